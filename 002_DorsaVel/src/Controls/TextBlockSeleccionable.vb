' Shows the chosen value of a list as underlined text and lets the user pick another one from a
' DevExpress popup menu opened by a left click. Whenever ItemsSource, DisplayMemberPath or
' SelectedValuePath changes and ItemsSource is set, the menu is rebuilt with one command per
' element. Each command writes that element's value into SelectedValue when executed. A
' SelectedValue change then refreshes the text, syncs the check marks of the menu's check items
' and raises the bubbling SelectionChanged event. Element values and display texts are read by
' reflection from the two path properties, or are the element itself and its ToString when a path
' is empty.
Imports System.ComponentModel
Imports System.Windows.Automation.Peers
Imports ValmeZo
Imports DevExpress.Xpf.Bars

Namespace Controls

  Public Class TextBlockSeleccionable
    Inherits TextBlock

    Private _PopUpMenu As PopupMenu

    ''' <summary>
    ''' Bubbling routed event whose arguments carry the old value as the single removed item and the
    ''' new value as the single added item.
    ''' </summary>
    Public Shared ReadOnly SelectionChangedEvent As RoutedEvent = EventManager.RegisterRoutedEvent("SelectionChanged", RoutingStrategy.Bubble, GetType(SelectionChangedEventHandler), GetType(TextBlockSeleccionable))

    Public Shared ReadOnly ItemsSourceProperty As DependencyProperty = DependencyProperty.Register("ItemsSource", GetType(IEnumerable), GetType(TextBlockSeleccionable), New FrameworkPropertyMetadata(AddressOf SourceChanged))
    Public Shared ReadOnly SelectedValueProperty As DependencyProperty = DependencyProperty.Register("SelectedValue", GetType(Object), GetType(TextBlockSeleccionable), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf SelectedValueChanged))
    Public Shared ReadOnly DisplayMemberPathProperty As DependencyProperty = DependencyProperty.Register("DisplayMemberPath", GetType(String), GetType(TextBlockSeleccionable), New FrameworkPropertyMetadata(AddressOf SourceChanged))
    Public Shared ReadOnly SelectedValuePathProperty As DependencyProperty = DependencyProperty.Register("SelectedValuePath", GetType(String), GetType(TextBlockSeleccionable), New FrameworkPropertyMetadata(AddressOf SourceChanged))


    ''' <summary>
    ''' Shared callback of the three source-related properties. When ItemsSource is Nothing it does
    ''' nothing, so the previous menu and text stay as they were.
    ''' </summary>
    Private Shared Sub SourceChanged(obj As DependencyObject, e As DependencyPropertyChangedEventArgs)
      Dim tb = DirectCast(obj, TextBlockSeleccionable)
      If tb.ItemsSource IsNot Nothing Then
        ' Null elements yield Nothing instead of a command, and every other element becomes a
        ' command built from its current value and display text.
        tb.ChangePopUpMenu(DXFunctions.CrearPopUpMenu(From ele In tb.ItemsSource Select tb.CrearComandoSeleccionable(ele)))

        ' Called after the rebuild because the text depends on the items and on both paths, not
        ' just on SelectedValue.
        tb.UpdateTextFromSelectedValue()
      End If
    End Sub

    Private Shared Sub SelectedValueChanged(obj As DependencyObject, e As DependencyPropertyChangedEventArgs)
      Dim tb = DirectCast(obj, TextBlockSeleccionable)
      ' The text is refreshed on every call, even when IsEqual reports the old and new values as
      ' equal.
      tb.UpdateTextFromSelectedValue()
      ' The check marks and the event both need an existing menu, so while ItemsSource has never
      ' been set SelectionChanged is not raised.
      If Not Sql.ExtensionesDeObject_Sql.IsEqual(e.NewValue, e.OldValue) AndAlso tb.PopUpMenu IsNot Nothing Then
        For Each i In tb.PopUpMenu.Items.Where(Function(it) TypeOf it Is BarCheckItem)
          Dim btn = DirectCast(i, BarCheckItem)
          ' Only BarCheckItem entries are touched: an item is checked when its DataContext is
          ' equal to the new value, and every other check item is unchecked.
          btn.IsChecked = Sql.ExtensionesDeObject_Sql.IsEqual(btn.DataContext, e.NewValue)
        Next

        tb.OnSelectionChanged(e)
      End If
    End Sub

    Private Sub UpdateTextFromSelectedValue()
      If SelectedValue Is Nothing Then
        Text = String.Empty
      Else
        Text = TextoElementoSeleccionado()
      End If
    End Sub

    ' Provide CLR accessors for the event
    Public Custom Event SelectionChanged As SelectionChangedEventHandler
      AddHandler(value As SelectionChangedEventHandler)
        Me.AddHandler(SelectionChangedEvent, value)
      End AddHandler
      RemoveHandler(value As SelectionChangedEventHandler)
        Me.RemoveHandler(SelectionChangedEvent, value)
      End RemoveHandler
      RaiseEvent(sender As Object, e As SelectionChangedEventArgs)
        Me.RaiseEvent(e)
      End RaiseEvent
    End Event


    Private Sub OnSelectionChanged(e As DependencyPropertyChangedEventArgs)
      ' The CLR event is raised through the routed event, so handlers attached on an ancestor with
      ' AddHandler also receive it.
      RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs(SelectionChangedEvent, {e.OldValue}, {e.NewValue}))
    End Sub

    Public Property SelectedValue As Object
      Get
        Return GetValue(SelectedValueProperty)
      End Get
      Set(value As Object)
        SetValue(SelectedValueProperty, value)
      End Set
    End Property

    Public Property DisplayMemberPath As Object
      Get
        Return GetValue(DisplayMemberPathProperty)
      End Get
      Set(value As Object)
        SetValue(DisplayMemberPathProperty, value)
      End Set
    End Property

    Public Property SelectedValuePath As Object
      Get
        Return GetValue(SelectedValuePathProperty)
      End Get
      Set(value As Object)
        SetValue(SelectedValuePathProperty, value)
      End Set
    End Property

    Public Property ItemsSource As IEnumerable
      Get
        Return GetValue(ItemsSourceProperty)
      End Get
      Set(value As IEnumerable)
        SetValue(ItemsSourceProperty, value)
      End Set
    End Property

    Public ReadOnly Property PopUpMenu As PopupMenu
      Get
        Return _PopUpMenu
      End Get
    End Property

    Public Sub New()
      MyBase.New
      ' Opening on the tunnelling preview release means it runs before bubbling MouseLeftButtonUp
      ' handlers of the text block and its ancestors.
      AddHandler PreviewMouseLeftButtonUp, New System.Windows.Input.MouseButtonEventHandler(AddressOf OnClick)
      TextDecorations = System.Windows.TextDecorations.Underline
      Me.HorizontalAlignment = HorizontalAlignment.Center
      Me.VerticalAlignment = VerticalAlignment.Center
    End Sub

    Private Function CrearComandoSeleccionable(ele As Object) As Comando
      If ele Is Nothing Then Return Nothing

      Dim v = Me.ValorDelElemento(ele)

      ' The value is read once here and captured, so selecting later sets the value the element
      ' had when the menu was built. Executing the command assigns SelectedValue and so goes
      ' through SelectedValueChanged.
      Return New Comando(v, TextoDelElemento(ele), Sub(a) SelectedValue = v)
    End Function

    Private Function TextoDelElemento(ele As Object) As String
      ' Example: with DisplayMemberPath "Name" and an element whose Name is 3, the text is "3".
      ' With no such public property the text is Nothing.
      If String.IsNullOrEmpty(DisplayMemberPath) Then
        Return ele.ToString()
      Else
        Dim p = ele.GetType().GetProperty(DisplayMemberPath)
        If p IsNot Nothing Then
          Dim v = p.GetMethod.Invoke(ele, Nothing)
          ' IConvertible values go through CStr, which formats numbers and dates with the current
          ' culture, and anything else falls back to ToString.
          If TypeOf v Is IConvertible Then Return CStr(v)
          Return If(v Is Nothing, Nothing, v.ToString())
        Else
          Return Nothing
        End If
      End If
    End Function

    Private Function ValorDelElemento(ele As Object) As Object
      ' With no path the element itself is the value. With a path naming no public property, every
      ' such element gets Nothing.
      If String.IsNullOrEmpty(SelectedValuePath) Then
        Return ele
      Else
        Dim p = ele.GetType().GetProperty(SelectedValuePath)
        If p IsNot Nothing Then
          Return p.GetMethod.Invoke(ele, Nothing)
        Else
          Return Nothing
        End If
      End If
    End Function

    Private Function TextoElementoSeleccionado() As String
      If SelectedValue Is Nothing Or ItemsSource Is Nothing Then
        Return String.Empty
      Else
        ' Elements are matched by comparing their value with SelectedValue through IsEqual. No
        ' match gives Nothing as text, and more than one match makes SingleOrDefault throw
        ' InvalidOperationException. Example: items with values 1, 2 and 3 and SelectedValue 2
        ' give the text of the second item.
        Return (From ele In ItemsSource Where ele IsNot Nothing AndAlso Sql.ExtensionesDeObject_Sql.IsEqual(SelectedValue, ValorDelElemento(ele)) Select TextoDelElemento(ele)).SingleOrDefault
      End If
    End Function

    Private Sub OnClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
      If PopUpMenu IsNot Nothing Then
        PopUpMenu.IsOpen = True
        ' Marking the event handled stops the release from reaching later handlers on the route.
        e.Handled = True
      End If
    End Sub

    Private Sub ChangePopUpMenu(p As PopupMenu)
      ' The old menu's Opening handler is detached so that a replaced menu no longer positions
      ' itself against this control.
      If _PopUpMenu IsNot Nothing Then RemoveHandler _PopUpMenu.Opening, AddressOf Me.OnPopUpMenuOpening
      _PopUpMenu = p
      AddHandler PopUpMenu.Opening, AddressOf Me.OnPopUpMenuOpening
      ' The same menu also becomes the DevExpress context menu, so a right click opens it too.
      BarManager.SetDXContextMenu(Me, _PopUpMenu)
    End Sub

    Private Sub OnPopUpMenuOpening(sender As Object, e As CancelEventArgs)
      ' Set on every opening, so both the left-click path and the context-menu path show the menu
      ' directly below the text.
      PopUpMenu.PlacementTarget = Me
      PopUpMenu.Placement = Primitives.PlacementMode.Bottom
    End Sub

  End Class

End Namespace
