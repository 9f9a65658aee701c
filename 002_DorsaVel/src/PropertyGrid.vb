Imports System.Windows.Markup

''' <summary>
''' One row of a form: the Caption, an editor of the value (a check box for a Boolean, otherwise a
''' text box) and, when CommandsVisible, a button for each Comando declared inside it. The value is
''' Value when bound, otherwise the property SourceProperty of the DataContext.
''' </summary>
<ContentProperty("Commands")>
Public Class PropertyGrid
    Inherits Grid

    Public Shared ReadOnly SourcePropertyProperty As DependencyProperty = DependencyProperty.Register("SourceProperty", GetType(String), GetType(PropertyGrid), New FrameworkPropertyMetadata(Nothing))
    ''' <summary>
    ''' A new caption goes straight into the label's content, so the label needs no binding of its
    ''' own.
    ''' </summary>
    Public Shared ReadOnly CaptionProperty As DependencyProperty = DependencyProperty.Register("Caption", GetType(String), GetType(PropertyGrid), New FrameworkPropertyMetadata(Nothing, Sub(d, e) DirectCast(d, PropertyGrid).Rotulo.Content = e.NewValue))
    ''' <summary>
    ''' Two-way by default, so a binding set on Value in markup writes edits back to its source.
    ''' </summary>
    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(Object), GetType(PropertyGrid), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))
    Public Shared ReadOnly CommandsVisibleProperty As DependencyProperty = DependencyProperty.Register("CommandsVisible", GetType(Boolean), GetType(PropertyGrid), New FrameworkPropertyMetadata(False))
    ''' <summary>
    ''' Each instance gets its own collection in the constructor; a default in the metadata would be
    ''' one collection shared by every row.
    ''' </summary>
    Public Shared ReadOnly CommandsProperty As DependencyProperty = DependencyProperty.Register("Commands", GetType(FreezableCollection(Of Comando)), GetType(PropertyGrid), New FrameworkPropertyMetadata(Nothing))

    Private ReadOnly Rotulo As New Label With {.VerticalAlignment = VerticalAlignment.Center, .Margin = New Thickness(3)}
    Private Construido As Boolean

    Public Sub New()
        SetValue(CommandsProperty, New FreezableCollection(Of Comando))
        ' SharedSizeGroup lines up the caption column across rows inside a container with
        ' Grid.IsSharedSizeScope set; column 1 (star) takes the editor and column 2 (auto) the
        ' command buttons.
        ColumnDefinitions.Add(New System.Windows.Controls.ColumnDefinition With {.Width = GridLength.Auto, .SharedSizeGroup = "PropertyGridCaption"})
        ColumnDefinitions.Add(New System.Windows.Controls.ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)})
        ColumnDefinitions.Add(New System.Windows.Controls.ColumnDefinition With {.Width = GridLength.Auto})
        Children.Add(Rotulo)
        ' The editor is built on Loaded, not here, because the choice of editor and its binding
        ' depend on Value, SourceProperty and DataContext, which are set only after construction.
        AddHandler Loaded, Sub() Construir()
    End Sub

    Public Property SourceProperty As String
        Get
            Return GetValue(SourcePropertyProperty)
        End Get
        Set(value As String)
            SetValue(SourcePropertyProperty, value)
        End Set
    End Property

    Public Property Caption As String
        Get
            Return GetValue(CaptionProperty)
        End Get
        Set(value As String)
            SetValue(CaptionProperty, value)
        End Set
    End Property

    Public Property Value As Object
        Get
            Return GetValue(ValueProperty)
        End Get
        Set(value As Object)
            SetValue(ValueProperty, value)
        End Set
    End Property

    Public Property CommandsVisible As Boolean
        Get
            Return GetValue(CommandsVisibleProperty)
        End Get
        Set(value As Boolean)
            SetValue(CommandsVisibleProperty, value)
        End Set
    End Property

    Public ReadOnly Property Commands As FreezableCollection(Of Comando)
        Get
            Return GetValue(CommandsProperty)
        End Get
    End Property

    ''' <summary>Value when it is bound or there is no SourceProperty; else the DataContext's property.</summary>
    Private Function Enlace() As Binding
        ' Example: with SourceProperty "Name" and Value unbound, the editor binds to the
        ' DataContext's Name; when Value is bound or SourceProperty is empty, the editor binds to
        ' Value on this element, whose own binding carries the edit on.
        If BindingOperations.IsDataBound(Me, ValueProperty) OrElse String.IsNullOrEmpty(SourceProperty) Then
            Return New Binding(NameOf(Value)) With {.Source = Me, .Mode = BindingMode.TwoWay, .UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged}
        End If
        ' No Source is given, so the path resolves against the editor's inherited DataContext.
        Return New Binding(SourceProperty) With {.Mode = BindingMode.TwoWay, .UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged}
    End Function

    Private Function EsBooleano() As Boolean
        ' A Value already holding a Boolean picks the check box even when SourceProperty is set; a
        ' Nothing Value falls through to the reflection check.
        If TypeOf Value Is Boolean Then Return True
        If String.IsNullOrEmpty(SourceProperty) OrElse DataContext Is Nothing Then Return False
        ' GetProperty looks for a public property by exact name; an unknown name gives Nothing and
        ' therefore a text box.
        Dim prop = DataContext.GetType.GetProperty(SourceProperty)
        ' A nullable Boolean counts too, so such a property also gets a check box.
        Return prop IsNot Nothing AndAlso (prop.PropertyType Is GetType(Boolean) OrElse prop.PropertyType Is GetType(Boolean?))
    End Function

    Private Sub Construir()
        ' Loaded can fire again when the element re-enters the tree; the flag keeps a second
        ' editor from being added.
        If Construido Then Return
        Construido = True
        Dim editor As FrameworkElement
        If EsBooleano() Then
            editor = New CheckBox With {.VerticalAlignment = VerticalAlignment.Center}
            editor.SetBinding(CheckBox.IsCheckedProperty, Enlace)
        Else
            editor = New TextBox With {.VerticalAlignment = VerticalAlignment.Center}
            editor.SetBinding(TextBox.TextProperty, Enlace)
        End If
        editor.Margin = New Thickness(3)
        SetColumn(editor, 1)
        Children.Add(editor)
        ' CommandsVisible and Commands are read only at the first Loaded; later changes add or
        ' remove no buttons.
        If CommandsVisible Then
            Dim botones As New StackPanel With {.Orientation = Orientation.Horizontal}
            For Each cmd In Commands
                Dim boton As New Button With {.Command = cmd, .ToolTip = cmd.Caption, .Margin = New Thickness(1), .Padding = New Thickness(2)}
                ' CObj gives both branches the type Object: a command with an icon shows a
                ' 16-pixel image, otherwise its caption text.
                boton.Content = If(cmd.Icono IsNot Nothing, CObj(New System.Windows.Controls.Image With {.Source = cmd.Icono, .Width = 16, .Height = 16}), cmd.Caption)
                botones.Children.Add(boton)
            Next
            SetColumn(botones, 2)
            Children.Add(botones)
        End If
    End Sub
End Class
