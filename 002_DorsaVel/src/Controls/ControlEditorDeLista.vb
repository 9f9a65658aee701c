Imports System.Collections
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports ValmeZo
Imports ValmeZo.Language

Namespace Controls
''' <summary>
''' Edits the value bound to Model under the caption Etiqueta: a list gets its items shown with the
''' commands New, Delete, Up, Down and (ShowViewCommand) View; a Boolean is a check box; any other value
''' is shown as text.
''' </summary>
Public Class ControlEditorDeLista
    Inherits UserControl

    ''' <summary>
    ''' Model binds two-way by default, so the check box built in Refresh writes its state back to
    ''' the bound source. Every change of Model rebuilds the whole content.
    ''' </summary>
    Public Shared ReadOnly ModelProperty As DependencyProperty = DependencyProperty.Register("Model",
        GetType(Object), GetType(ControlEditorDeLista),
        New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, Sub(d, e) DirectCast(d, ControlEditorDeLista).Refresh()))

    ''' <summary>
    ''' The caption and the button set are built once inside Refresh rather than bound. So a change
    ''' of Etiqueta or ShowViewCommand must rebuild too.
    ''' </summary>
    Public Shared ReadOnly EtiquetaProperty As DependencyProperty = DependencyProperty.Register("Etiqueta",
        GetType(String), GetType(ControlEditorDeLista), New PropertyMetadata(Nothing, Sub(d, e) DirectCast(d, ControlEditorDeLista).Refresh()))

    Public Shared ReadOnly ShowViewCommandProperty As DependencyProperty = DependencyProperty.Register("ShowViewCommand",
        GetType(Boolean), GetType(ControlEditorDeLista), New PropertyMetadata(True, Sub(d, e) DirectCast(d, ControlEditorDeLista).Refresh()))

    Public Property Model As Object
        Get
            Return GetValue(ModelProperty)
        End Get
        Set(value As Object)
            SetValue(ModelProperty, value)
        End Set
    End Property

    Public Property Etiqueta As String
        Get
            Return GetValue(EtiquetaProperty)
        End Get
        Set(value As String)
            SetValue(EtiquetaProperty, value)
        End Set
    End Property

    Public Property ShowViewCommand As Boolean
        Get
            Return GetValue(ShowViewCommandProperty)
        End Get
        Set(value As Boolean)
            SetValue(ShowViewCommandProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' One ListBox is reused across rebuilds and moved from the old root into the new one.
    ''' </summary>
    Private ReadOnly Lista As New ListBox With {.Margin = New Thickness(4)}

    ''' <summary>
    ''' Items is Nothing whenever Model is not an IList, and that is what sends Refresh to the text
    ''' fallback.
    ''' </summary>
    Private ReadOnly Property Items As IList
        Get
            Return TryCast(Model, IList)
        End Get
    End Property

    ''' <summary>
    ''' The type of the list's items: the generic argument of the list, or Object.
    ''' </summary>
    Private ReadOnly Property ItemType As Type
        Get
            Dim t = Items?.GetType
            ' The runtime type and its interfaces are searched for IList(Of T). A List(Of Foo)
            ' yields Foo. A list with only the non-generic IList yields Object, as does a null
            ' Model.
            Dim listType = t?.GetInterfaces.Concat({t}).FirstOrDefault(Function(i) i.IsGenericType AndAlso i.GetGenericTypeDefinition Is GetType(IList(Of )))
            Return If(listType?.GetGenericArguments.First, GetType(Object))
        End Get
    End Property

    Private Sub Refresh()
        Dim root As New DockPanel
        ' A null Model takes the Boolean branch as well. Ticking the box writes True into Model,
        ' which triggers Refresh again.
        If Model Is Nothing OrElse TypeOf Model Is Boolean Then
            Dim check As New CheckBox With {.Content = Etiqueta, .Margin = New Thickness(4)}
            check.SetBinding(CheckBox.IsCheckedProperty, New Binding(NameOf(Model)) With {.Source = Me, .Mode = BindingMode.TwoWay})
            root.Children.Add(check)
        ElseIf Items IsNot Nothing Then
            Dim caption As New TextBlock With {.Text = Etiqueta, .Margin = New Thickness(4)}
            DockPanel.SetDock(caption, Dock.Top)
            root.Children.Add(caption)
            Dim buttons As New StackPanel With {.Margin = New Thickness(4)}
            buttons.Children.Add(CommandButton(Literals._New, AddressOf AddNew))
            buttons.Children.Add(CommandButton(Literals.Delete, AddressOf DeleteSelected))
            buttons.Children.Add(CommandButton(Literals.Up, Sub() MoveSelected(-1)))
            buttons.Children.Add(CommandButton(Literals.Down, Sub() MoveSelected(1)))
            If ShowViewCommand Then buttons.Children.Add(CommandButton(Literals.View, AddressOf ViewSelected))
            DockPanel.SetDock(buttons, Dock.Right)
            root.Children.Add(buttons)
            ' ItemsSource is cleared first because assigning the same list instance again is not a
            ' change, and the view would not refresh.
            Lista.ItemsSource = Nothing
            Lista.ItemsSource = Items
            ' An element can have only one parent panel, so Lista is removed from the previous
            ' root before it is added to the new one.
            If Lista.Parent IsNot Nothing Then DirectCast(Lista.Parent, Panel).Children.Remove(Lista)
            root.Children.Add(Lista)
        Else
            ' Any value that is neither a Boolean nor an IList is only shown as "caption: value"
            ' text, with no editing.
            root.Children.Add(New TextBlock With {.Text = $"{Etiqueta}: {Model}", .Margin = New Thickness(4)})
        End If
        Content = root
    End Sub

    Private Shared Function CommandButton(caption As String, action As Action) As Button
        Dim b As New Button With {.Content = caption, .Margin = New Thickness(0, 0, 0, 4), .Padding = New Thickness(8, 2, 8, 2)}
        AddHandler b.Click, Sub() action()
        Return b
    End Function

    ''' <summary>
    ''' A new item of the list's type: created directly when one class creates it, otherwise chosen among them.
    ''' </summary>
    Private Sub AddNew()
        ' With exactly one creator class it is used directly. With several, a selection panel
        ' opens. With none, or an empty choice, nothing is added.
        Dim creators = ItemType.CreatorClasses.ToList
        Dim chosen As Type = Nothing
        If creators.Count = 1 Then
            chosen = creators.Single
        ElseIf creators.Count > 1 Then
            Dim nodes = creators.Select(Function(c) New NodoType(c))
            chosen = Paneles.PanelSeleccionNodo.SelectSingleNode(Of NodoType)(New Paneles.PanelSeleccionNodoOptions(Of NodoType)(nodes) With {.Title = Literals.SelectTheType})?.Type
        End If
        If chosen Is Nothing Then Exit Sub
        Dim item = chosen.InvokeConstructor()
        ' The list raises no change notifications through IList, so the view is refreshed by hand
        ' after each change.
        Items.Add(item)
        Lista.Items.Refresh()
        Lista.SelectedItem = item
    End Sub

    Private Sub DeleteSelected()
        If Lista.SelectedItem Is Nothing Then Exit Sub
        ' The selected instance is removed by value through IList.Remove.
        Items.Remove(Lista.SelectedItem)
        Lista.Items.Refresh()
    End Sub

    Private Sub MoveSelected(offset As Integer)
        Dim item = Lista.SelectedItem
        If item Is Nothing Then Exit Sub
        Dim index = Items.IndexOf(item)
        Dim newIndex = index + offset
        ' A move out of range does nothing. Example: with 3 items, moving index 2 down gives 3,
        ' which is not below Count, so nothing moves.
        If newIndex < 0 OrElse newIndex >= Items.Count Then Exit Sub
        ' Remove-then-insert works directly with newIndex. Example: index 1 moved down leaves 2
        ' items after the remove, and inserting at 2 puts the item last.
        Items.RemoveAt(index)
        Items.Insert(newIndex, item)
        Lista.Items.Refresh()
        Lista.SelectedItem = item
    End Sub

    ''' <summary>
    ''' Shows the selected item as its SDL text.
    ''' </summary>
    Private Sub ViewSelected()
        If Lista.SelectedItem Is Nothing Then Exit Sub
        ' The item's ToString is the box title and its Sydadex serialization is the body.
        UserInteraction.Box(Lista.SelectedItem.ToString, Sydadex.Sql.ExtensionesDeObject_Sql.SydadexSerialize(Lista.SelectedItem))
    End Sub

End Class
End Namespace
