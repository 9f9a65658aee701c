Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ValmeZo

Namespace Behaviors

''' <summary>
''' Behavior que permite que un TreeView realice selecciones del tipo MultiExtended
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class TreeViewSelectionMultipleBehavior

#Region "Clases Privadas"

    ''' <summary>
    ''' Holds the TreeView so that the instance handlers can pass it to the shared selection
    ''' routines. One instance is created each time AllowMultipleSelection is set to True.
    ''' </summary>
    Private Class TreeViewHandler

        Private ReadOnly TreeView As TreeView

        Sub New(tv As TreeView)
            TreeView = tv
        End Sub

        Public Function GetNewMouseHandler() As [Delegate]
            Return New MouseButtonEventHandler(AddressOf OnTreeViewItemMouseUp)
        End Function

        Public Function GetNewKeyboardHandler() As [Delegate]
            Return New KeyEventHandler(AddressOf OnTreeViewItemKeyDown)
        End Function

        Private Sub OnTreeViewItemMouseUp(sender As Object, e As MouseButtonEventArgs)
            Dim parentTreeViewItem As TreeViewItem = Nothing

            ' check whether user clicked on an expander button:
            If TypeOf e.OriginalSource Is Primitives.ToggleButton Then
                Return
            End If

            ' A Run is a content element and not part of the visual tree, so the search for the
            ' item starts from its parent element.
            If TypeOf e.OriginalSource Is Documents.Run Then
                parentTreeViewItem = FindParentTreeViewItem((CType(e.OriginalSource, Documents.Run)).Parent)
            Else
                parentTreeViewItem = FindParentTreeViewItem(e.OriginalSource)
            End If

            ' Clicks on empty space in the tree leave the selection unchanged.
            If parentTreeViewItem Is Nothing Then Return

            ' Modifiers are compared exactly, so Ctrl+Shift together falls to Case Else and
            ' selects a single item.
            Select Case Keyboard.Modifiers
                Case ModifierKeys.Control
                    'Ctrl + single click toggles
                    ToggleSingleItem(TreeView, parentTreeViewItem)
                Case ModifierKeys.Shift
                    'Shift selects multiple items continuously
                    SelectMultipleItemsContinuously(TreeView, parentTreeViewItem)
                Case Else
                    'Single click selects only one item
                    SelectSingleItem(TreeView, parentTreeViewItem)
            End Select

            'Deshabilitada propagación la selección.
            'En cualquier caso los eventos que se generan a nivel lógico seguirán desencadenándose
            e.Handled = True
        End Sub

        Private Sub OnTreeViewItemKeyDown(sender As Object, e As KeyEventArgs)
            ' Key presses that bubble up from controls inside an item's content are ignored. Only
            ' the focused item container drives navigation.
            If Not TypeOf e.OriginalSource Is TreeViewItem Then Return

            Dim anchorTreeViewItem = CType(e.OriginalSource, TreeViewItem)
            If anchorTreeViewItem Is Nothing Then Return

            Dim treeViewItemToSelect As TreeViewItem = Nothing

            ' Any other key leaves treeViewItemToSelect as Nothing and ends at the check below.
            ' Space never gets past that check either.
            Select Case e.Key
                Case Key.Space  'Pulsada Tecla Space
                    If Keyboard.Modifiers = ModifierKeys.Control Then ToggleSingleItem(TreeView, anchorTreeViewItem)
                    Exit Select
                Case Key.Up 'Pulsada Tecla direccional Up
                    treeViewItemToSelect = GetRelativeItem(TreeView, anchorTreeViewItem, -1)
                    Exit Select
                Case Key.Down 'Pulsada Tecla direccional Down
                    treeViewItemToSelect = GetRelativeItem(TreeView, anchorTreeViewItem, 1)
                    Exit Select
            End Select

            If treeViewItemToSelect Is Nothing Then Return

            ' Alt and other modifier combinations with an arrow key do nothing.
            Select Case Keyboard.Modifiers
                Case ModifierKeys.Control
                    'Se ha pulsado CTRL + Direccional. Sólo traslada el foco
                    Keyboard.Focus(treeViewItemToSelect)
                Case ModifierKeys.Shift
                    'Se ha pulsado SHIFT + Direccional. Continuar la selección
                    SelectMultipleItemsContinuously(TreeView, treeViewItemToSelect)
                Case ModifierKeys.None
                    'Direccional sin modificadores. Selección simple
                    SelectSingleItem(TreeView, treeViewItemToSelect)
            End Select
        End Sub

    End Class

#End Region

#Region "declaraciones"

    ''' <summary>
    ''' Setting this to True creates the SelectedItems list if it is missing and attaches the mouse
    ''' and key handlers.
    ''' </summary>
    Public Shared ReadOnly AllowMultipleSelectionProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("AllowMultipleSelection", GetType(Boolean), GetType(TreeViewSelectionMultipleBehavior),
                                            New PropertyMetadata(False, AddressOf OnAllowMultipleSelectionPropertyChanged))

    ''' <summary>
    ''' Holds TreeViewItem containers, not data items. DeSelectUnloadedItems casts it to List(Of
    ''' Object), so a list supplied from outside must be of that type.
    ''' </summary>
    Public Shared ReadOnly SelectedItemsProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("SelectedItems", GetType(IList), GetType(TreeViewSelectionMultipleBehavior))

    ''' <summary>
    ''' The start point for Shift ranges. Only SelectSingleItem sets it, so a Shift selection made
    ''' before any plain click or arrow selection does nothing.
    ''' </summary>
    Private Shared ReadOnly AnchorItemProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("AnchorItem", GetType(TreeViewItem), GetType(TreeViewSelectionMultipleBehavior))

    ''' <summary>
    ''' The TreeViewHandler whose handlers are currently attached, so they can be removed again.
    ''' </summary>
    Private Shared ReadOnly HandlerProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("Handler", GetType(Object), GetType(TreeViewSelectionMultipleBehavior))

    ''' <summary>
    ''' A per-item flag. Each change repaints the item's background and adds the item to, or removes
    ''' it from, SelectedItems.
    ''' </summary>
    Public Shared ReadOnly IsItemSelectedProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("IsItemSelected", GetType(Boolean), GetType(TreeViewSelectionMultipleBehavior),
                                            New FrameworkPropertyMetadata(AddressOf OnIsItemSelectedChanged))

#End Region

#Region "get_set"

#Region "AllowMultipleSelection"

    Public Shared Function GetAllowMultipleSelection(tv As TreeView) As Boolean
        Return CBool(tv.GetValue(AllowMultipleSelectionProperty))
    End Function

    Public Shared Sub SetAllowMultipleSelection(tv As TreeView, value As Boolean)
        tv.SetValue(AllowMultipleSelectionProperty, value)
    End Sub

#End Region

#Region "SelectedItems"

    Public Shared Function GetSelectedItems(tv As TreeView) As IList
        Return DirectCast(tv.GetValue(SelectedItemsProperty), IList)
    End Function

    Public Shared Sub SetSelectedItems(tv As TreeView, value As IList)
        tv.SetValue(SelectedItemsProperty, value)
    End Sub

#End Region

#Region "AnchorItem"

    Private Shared Function GetAnchorItem(tv As TreeView) As TreeViewItem
        Return DirectCast(tv.GetValue(AnchorItemProperty), TreeViewItem)
    End Function

    Private Shared Sub SetAnchorItem(tv As TreeView, value As TreeViewItem)
        tv.SetValue(AnchorItemProperty, value)
    End Sub

#End Region

#Region "IsItemSelected"

    Public Shared Function GetIsItemSelected(target As TreeViewItem) As Boolean
        Return CBool(target.GetValue(IsItemSelectedProperty))
    End Function

    Public Shared Sub SetIsItemSelected(target As TreeViewItem, value As Boolean)
        target.SetValue(IsItemSelectedProperty, value)
    End Sub

#End Region

#End Region

#Region "Funciones"

    ''' <summary>
    ''' Llamada al obtener un nuevo valor para AllowMultipleSelectionProperty
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Shared Sub OnAllowMultipleSelectionPropertyChanged(obj As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim treeView = TryCast(obj, TreeView)

        If treeView IsNot Nothing Then
            If CBool(e.NewValue) Then
                ' An existing list, for example one supplied by a binding, is kept.
                If GetSelectedItems(treeView) Is Nothing Then SetSelectedItems(treeView, New List(Of Object)())

                'Añade los controladores
                Dim th = New TreeViewHandler(treeView)
                treeView.SetValue(HandlerProperty, th)

                ' handledEventsToo is True so these handlers still run after the TreeView or its
                ' items have marked the event as handled.
                treeView.AddHandler(UIElement.MouseLeftButtonUpEvent, th.GetNewMouseHandler, True)
                treeView.AddHandler(UIElement.KeyDownEvent, th.GetNewKeyboardHandler, True)
            Else
                Dim th = TryCast(treeView.GetValue(HandlerProperty), TreeViewHandler)
                If th IsNot Nothing Then
                    treeView.RemoveHandler(UIElement.MouseLeftButtonUpEvent, th.GetNewMouseHandler)
                    treeView.RemoveHandler(UIElement.KeyDownEvent, th.GetNewKeyboardHandler)
                    treeView.ClearValue(HandlerProperty)
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' If the item is already under a TreeView, the change is applied at once. Otherwise it is
    ''' applied when the item raises Loaded.
    ''' </summary>
    Private Shared Sub OnIsItemSelectedChanged(obj As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim treeViewItem = TryCast(obj, TreeViewItem)

        'TreeView ancestor of current TreeViewItem (whether it's the direct parent or not)
        Dim parentTreeView = treeViewItem?.VisualTreeAncestor(Of TreeView)()
        If parentTreeView IsNot Nothing Then
            ManageItemIsSelectedChanged(treeViewItem, parentTreeView)
            Return
        End If

        'Si el elemento aún no está cargado se gestiona al cargarse
        If treeViewItem.IsLoaded Then Return

        ' RaiseIsItemSelectedChangedOnItemLoaded removes this handler, so it runs once.
        RemoveHandler treeViewItem.Loaded, AddressOf RaiseIsItemSelectedChangedOnItemLoaded
        AddHandler treeViewItem.Loaded, AddressOf RaiseIsItemSelectedChangedOnItemLoaded
    End Sub

    '''<summary>
    ''' Add or remove item provided by item container to/from control.SelectedItems list.
    '''</summary>
    '''<param name="treeViewItem">Item that represents item container of treee view control.</param>
    '''<param name="treeView">treeView control.</param>
    Private Shared Sub ManageItemIsSelectedChanged(treeViewItem As TreeViewItem, treeView As TreeView)
        Dim selectedItems = GetSelectedItems(treeView)
        ' Without a SelectedItems list, neither the list nor the background changes.
        If selectedItems Is Nothing Then Return

        Dim isSelected = GetIsItemSelected(treeViewItem)
        ChangeBackgroundContenido(treeViewItem, isSelected)

        ' The callback runs only when the value actually changes, so an item is added once each
        ' time its flag turns True.
        If isSelected Then
            'Add to selected items list
            selectedItems.Add(treeViewItem)
        Else
            'Remove from selected items list
            selectedItems.Remove(treeViewItem)
        End If
    End Sub

    Private Shared Sub RaiseIsItemSelectedChangedOnItemLoaded(sender As Object, e As RoutedEventArgs)
        Dim treeViewItem = CType(sender, TreeViewItem)
        Dim treeView = treeViewItem?.LogicalTreeAncestor(Of TreeView)()

        If treeView IsNot Nothing Then
            'Loads Visual Tree of TreeViewItem
            treeViewItem.ApplyTemplate()
            ManageItemIsSelectedChanged(treeViewItem, treeView)
        End If

        RemoveHandler treeViewItem.Loaded, AddressOf RaiseIsItemSelectedChangedOnItemLoaded
    End Sub

    ''' <summary>
    ''' Paints the "IsDefault" template part. Any failure, such as a missing template or a part that
    ''' is not a Border, is swallowed: the selection still changes, only without the highlight.
    ''' </summary>
    Private Shared Sub ChangeBackgroundContenido(treeviewItem As TreeViewItem, isSelected As Boolean)

        Try
            Dim cuerpo = CType(treeviewItem.Template.FindName("IsDefault", treeviewItem), Border)

            If isSelected Then
                cuerpo.Background = DXFunctions.GetThemePaletteColor("SelectionBackground")
            Else
                cuerpo.Background = Nothing
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Selects every visible item between the anchor and the target, both ends included. Example:
    ''' with items A B C D E, anchor B and a click on D, the selection is B C D. The anchor does not
    ''' move, so the next Shift selection starts from B again.
    ''' </summary>
    Private Shared Sub SelectMultipleItemsContinuously(tv As TreeView, treeViewItem As TreeViewItem)
        Dim anchorTreeViewItem = GetAnchorItem(tv)
        If anchorTreeViewItem Is Nothing Then Return

        'Special case (user hit SHIFT on the anchor item itself)
        If anchorTreeViewItem Is treeViewItem Then
            SelectSingleItem(tv, treeViewItem)
            Return
        End If

        Dim selection = False
        ' DeSelectAll returns the flattened containers in display order, and that list is reused
        ' for the walk.
        Dim treeItems As IEnumerable(Of TreeViewItem) = DeSelectAll(tv)

        For Each treeItem In treeItems
            If treeItem Is treeViewItem OrElse treeItem Is anchorTreeViewItem Then
                'Start or stop selection
                selection = Not selection
                SetIsItemSelected(treeItem, True)
            ElseIf selection AndAlso treeItem.IsVisible Then
                'Select the item if is was in between the first one and the
                'last one.
                'Only if the item is visible
                SetIsItemSelected(treeItem, True)
            End If
        Next treeItem
    End Sub

    Private Shared Sub SelectSingleItem(tv As TreeView, treeViewItem As TreeViewItem)
        DeSelectAll(tv)
        SetIsItemSelected(treeViewItem, True)
        ' Every plain selection also becomes the anchor for later Shift selections.
        SetAnchorItem(tv, treeViewItem)
    End Sub

    ''' <summary>
    ''' Toggling does not move the anchor.
    ''' </summary>
    Private Shared Sub ToggleSingleItem(tv As TreeView, treeViewItem As TreeViewItem)
        Dim isSelected = Not GetIsItemSelected(treeViewItem)
        SetIsItemSelected(treeViewItem, isSelected)

        ' Also clears the TreeView's own single selection, which would otherwise keep the item
        ' highlighted after it has been toggled off.
        If Not isSelected And treeViewItem.IsSelected Then
            treeViewItem.IsSelected = False
            tv.Focus()
        End If

        'Some items may have been disposed into a VirtualizingStackPanel
        'of the control, and thus the IsSelected property value may 
        'become false even though it is selected through the value
        'of the IsItemSelectedProperty attachedproperty.
        DeSelectUnloadedItems(tv)
    End Sub

    ''' <summary>
    ''' Only containers that have been generated are reset. The Clear then also drops list entries
    ''' for containers that were not generated, although their IsItemSelected flag is left as it
    ''' was.
    ''' </summary>
    Private Shared Function DeSelectAll(tv As TreeView) As IEnumerable(Of TreeViewItem)
        Dim treeViewItems = GetItemsRecursively(Of TreeViewItem)(tv)

        For Each treeViewItem In treeViewItems
            SetIsItemSelected(treeViewItem, False)
        Next treeViewItem

        GetSelectedItems(tv).Clear()

        Return treeViewItems
    End Function

    Private Shared Sub DeSelectUnloadedItems(tv As TreeView)
        Dim selectedItems = CType(GetSelectedItems(tv), List(Of Object))

        ' Iterates over a copy so entries can be removed during the loop. Every entry must be a
        ' TreeViewItem.
        For Each treeViewItem As TreeViewItem In selectedItems.ToList
            If Not treeViewItem.IsLoaded Then
                selectedItems.Remove(treeViewItem)
            End If
        Next treeViewItem
    End Sub

    Private Shared Function FindParentTreeViewItem(eventSource As Object) As TreeViewItem
        Return (TryCast(eventSource, DependencyObject))?.VisualTreeAncestor(Of TreeViewItem)()
    End Function

    ''' <summary>
    ''' Devuelve una lista con todos los ítems de un ItemsControl y sus descendientes
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="parentItem"></param>
    ''' <returns></returns>
    ''' <remarks>Se recorren los contenedores generados por el ItemContainerGenerator en lugar del árbol lógico porque
    ''' hay ItemsControls que no son descendientes lógicos del control, como los que se hallan dentro de un TreeViewItem.</remarks>
    Private Shared Function GetItemsRecursively(Of T As ItemsControl)(parentItem As ItemsControl) As IList(Of T)
        If parentItem Is Nothing Then Throw New ArgumentNullException(NameOf(parentItem))

        Dim res = New List(Of T)
        ' The walk is depth-first with the parent before its children, which matches display order
        ' from top to bottom. ContainerFromIndex returns Nothing for containers not yet generated,
        ' so those items and their children are skipped.
        For i As Integer = 0 To parentItem.Items.Count - 1
            Dim currentItem = TryCast(parentItem.ItemContainerGenerator.ContainerFromIndex(i), T)
            If currentItem IsNot Nothing Then
                res.Add(currentItem)
                res.AddRange(GetItemsRecursively(Of T)(currentItem))
            End If
        Next

        Return res
    End Function

    ''' <summary>
    ''' Devuelve el ItemControl relativo a uno dado. Útil para navegar en los items de la colection en el sentido de incrementarse
    ''' los índices 
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="tv">TreeView que controla las interacciones y cuyos elementos forman parte de la collección de elementos en la que está buscándose el anterior relativo</param>
    ''' <param name="item">Item desde el que están determinándose el Item relativo anterior</param>
    ''' <param name="relativePosition">La posición relativa del item buscado a partir del actual introducido</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetRelativeItem(Of T As ItemsControl)(tv As TreeView, item As T, relativePosition As Integer) As T
        ' Returns Nothing when the item is not among the generated containers or the step passes
        ' the first or last one. For example, Up on the first item gives Nothing, so the key press
        ' does nothing.
        If item Is Nothing Then Throw New ArgumentNullException(NameOf(item))

        Dim retVal As T
        Dim itemsRecursively = GetItemsRecursively(Of T)(tv).Where(Function(i) i.IsVisible).ToList()
        Dim actualIndex = itemsRecursively.IndexOf(item)
        If actualIndex >= 0 Then
            Dim nextIndex = actualIndex + relativePosition
            If nextIndex >= 0 AndAlso nextIndex < itemsRecursively.Count Then retVal = itemsRecursively(nextIndex)
        End If
        Return retVal
    End Function

#End Region

End Class

End Namespace
