' Provides tree helpers for ItemsControls whose items are Nodo objects, which are themselves
' TreeViewItems. The helpers enumerate, find, select, expand and collapse those nodes, and read or
' set multi-selection state through TreeViewSelectionMultipleBehavior attached properties.
' Recursion always goes through SubNodos, which considers only Nodo entries of Items. Searches can
' call LoadIfNeeded so that children not yet loaded are reached.
Option Strict On
Option Explicit On
Imports System.Windows.Controls
Imports ValmeZo
Imports DorsaVel.Behaviors

Public Module ExtensionesDeItemsControls

    <Runtime.CompilerServices.Extension()>
    Public Function TodosLosSubNodos(Of T As Nodo)(itemsControl As ItemsControl, Optional autoCargar As Boolean = False) As IEnumerable(Of T)
        Dim lista As New List(Of T)
        For Each subNodo In itemsControl.SubNodos 'Itera cada hijo
            If autoCargar Then subNodo.LoadIfNeeded(True)
            If TypeOf subNodo Is T Then lista.Add(CType(subNodo, T))
            lista.AddRange(subNodo.TodosLosSubNodos(Of T)(autoCargar)) 'Agrega los hijos de cada hijo
        Next
        Return lista
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Sub ExpandFullTree(n As Nodo)
        ' Loads each node before reading its children, so the recursion reaches the whole tree.
        n.LoadIfNeeded(True)
        For Each x In n.SubNodos
            x.ExpandFullTree()
        Next
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Sub CollapseChildren(itemsControl As ItemsControl)
        ' Passes False, so only nodes already loaded are collapsed; nothing is loaded on the way.
        Call itemsControl.TodosLosSubNodos(Of Nodo)(False).ForEach(Sub(n) n.IsExpanded = False)
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Sub ExpandChildren(itemsControl As ItemsControl)
        Call itemsControl.TodosLosSubNodos(Of Nodo)(False).ForEach(Sub(n) n.IsExpanded = True)
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Function SubNodos(itemsControl As ItemsControl) As IEnumerable(Of Nodo)
        Return itemsControl.SubNodos(Of Nodo)
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function SubNodos(Of T As Nodo)(itemsControl As ItemsControl) As IEnumerable(Of T)
        ' ToList takes a snapshot, so later changes to Items do not alter the returned sequence.
        ' Entries that are not T are dropped.
        Return (From item In itemsControl.Items.Cast(Of Object)
                Where TypeOf item Is T
                Select CType(item, T)).ToList
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function FindNode(Of T As Nodo)(itemsControl As ItemsControl, predicate As Predicate(Of T)) As T
        ' FindNodes is lazy, so FirstOrDefault stops at the first pre-order match and loads only
        ' the nodes visited before it. It returns Nothing when nothing matches.
        Return itemsControl.FindNodes(predicate, True).FirstOrDefault
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Sub SelectNode(Of T As Nodo)(itemsControl As ItemsControl, predicate As Predicate(Of T))
        If predicate Is Nothing Then Exit Sub
        Dim sn = itemsControl.FindNode(predicate)
        If sn Is Nothing Then Exit Sub
        ' Parents are expanded first so the node is visible in the tree before it is scrolled to,
        ' selected and focused.
        sn.ExpandParents()
        sn.BringIntoView()
        sn.IsSelected = True
        sn.Focus()
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Sub SelectMultipleNodes(Of T As Nodo)(treeView As TreeView, predicate As Predicate(Of T))
        If predicate Is Nothing Then Exit Sub
        ' When multiple selection is off, only the first match is selected through SelectNode.
        If AllowMultipleSelection(treeView) Then
            For Each sn In treeView.FindNodes(predicate, True)
                sn.ExpandParents()
                sn.BringIntoView()
                ' Every match is flagged, and each one is expanded to and scrolled to in turn.
                sn.SetMultipleSelected(True)
            Next
        Else
            treeView.SelectNode(predicate)
        End If
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Function AllowMultipleSelection(tv As TreeView) As Boolean
        Return TreeViewSelectionMultipleBehavior.GetAllowMultipleSelection(tv)
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function SelectedItems(tv As TreeView) As IList
        Return TreeViewSelectionMultipleBehavior.GetSelectedItems(tv)
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function HasMultipleItemsSelected(tv As TreeView) As Boolean
        ' True only when multiple selection is enabled and the selected list holds more than one
        ' item.
        Return TreeViewSelectionMultipleBehavior.GetAllowMultipleSelection(tv) AndAlso
            tv.SelectedItems.Count > 1
    End Function

    'Verifica el flag
    <Runtime.CompilerServices.Extension()>
    Public Function IsMultipleSelected(item As TreeViewItem) As Boolean
        Return TreeViewSelectionMultipleBehavior.GetIsItemSelected(item)
    End Function

    'Setea el flag (remarcando el item)
    <Runtime.CompilerServices.Extension()>
    Public Sub SetMultipleSelected(item As TreeViewItem, isMultipleSelected As Boolean)
        TreeViewSelectionMultipleBehavior.SetIsItemSelected(item, isMultipleSelected)
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Function EstaCompartiendoSeleccion(item As TreeViewItem) As Boolean
        ' An item with no TreeView ancestor yields False.
        Dim tv = item.VisualTreeAncestor(Of TreeView)
        Return tv IsNot Nothing AndAlso
               tv.HasMultipleItemsSelected() AndAlso
               item.IsMultipleSelected()
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Sub AddNodoError(tv As TreeView, ex As Exception, clearCurrentItems As Boolean)
        ' With clearCurrentItems False, the error node is added after the existing items.
        If clearCurrentItems Then tv.Items.Clear()
        tv.Items.Add(New NodoError(ex))
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Iterator Function SelectedItems(Of T As TreeViewItem)(tv As TreeView) As IEnumerable(Of T)
        ' Lazy iterator: a null TreeView or a null selected list gives an empty sequence, and
        ' entries that are not T are skipped.
        If tv IsNot Nothing Then
            Dim lista = tv.SelectedItems
            If lista IsNot Nothing Then
                For Each item In lista.Cast(Of Object).Where(Function(it) TypeOf it Is T)
                    Yield CType(item, T)
                Next
            End If
        End If
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Iterator Function FindNodes(Of T As Nodo)(itemsControl As ItemsControl, predicate As Predicate(Of T), autoLoadChildren As Boolean) As IEnumerable(Of T)
        For Each sn In itemsControl.SubNodos
            ' Yields a match before searching its children (pre-order), and loads each node before
            ' recursing so that matches inside unloaded nodes are found.
            If TypeOf sn Is T AndAlso predicate(CType(sn, T)) Then Yield CType(sn, T)
            If autoLoadChildren Then sn.LoadIfNeeded(False)
            For Each ssn In sn.FindNodes(predicate, autoLoadChildren)
                Yield ssn
            Next
        Next
    End Function

End Module
