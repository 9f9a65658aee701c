' Drag-and-drop reorganisation of Nodo trees. A drop goes from NodeReorganizableOnDrop to
' DropItem, which uses reflection to call the generic Drop or DropWithNodeFrom for each
' INodeContainer(Of T) that the target, or else its parent, implements. Those methods check
' acceptance, turn the dropped object into a T with ChooseDroppedItem (which also detaches the
' item's old node), then add or insert it. Add, insert and remove change the model first and the
' node tree only when the node is not linked to an observable collection, bracketed by optional
' started and completed calls. Acceptance comes from INodeContainerRejectChildren, and the Ctrl
' key inverts the default.
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports ValmeZo
Imports Crono.Sql

Public Module ExtensionesDeNodeReorganizable

    ''' <summary>
    ''' During tests, setting this true makes IsCtrlKeyDown report true with no key pressed; outside
    ''' tests it has no effect.
    ''' </summary>
    Friend Property SimulateCtrlKeyDownInTests As Boolean

    Private ReadOnly Property IsCtrlKeyDown As Boolean
        Get
            Return If(Crono.Sql.CurrentDomain.IsTesting, SimulateCtrlKeyDownInTests OrElse Common.Device.IsControlKeyDown, Common.Device.IsControlKeyDown)
        End Get
    End Property

    <Extension()>
    Private Function ItemOperations(Of T)(container As INodeContainer(Of T)) As INodeContainerOnItemOperations(Of T)
        Return TryCast(container, INodeContainerOnItemOperations(Of T))
    End Function

    <Extension()>
    Public Function IsNodeReorganizable(node As Nodo) As Boolean
        ' True when the type implements any closed INodeReorganizable(Of ) or INodeContainer(Of ),
        ' meaning it can be dragged or can receive drops.
        Dim nodeType = node.GetType
        Dim iReorganizableImplementations = nodeType.GetGenericInterfaceImplementations(GetType(INodeReorganizable(Of )))
        Dim nodeContainerImplementations = nodeType.GetGenericInterfaceImplementations(GetType(INodeContainer(Of )))
        Return iReorganizableImplementations.FirstOrDefault IsNot Nothing OrElse nodeContainerImplementations.FirstOrDefault IsNot Nothing
    End Function

    <Extension()>
    Public Sub AddNewChild(Of T)(container As INodeContainer(Of T), item As T)
        Dim operations As INodeContainerOnItemOperations(Of T) = container.ItemOperations
        If operations IsNot Nothing Then
            operations.OnItemOperationStarted()
        End If

        ' The model changes first; when the node is linked to an observable collection, only the
        ' model is changed here and the node's own list is left alone.
        container.AddItemInModel(item)
        Dim node = CType(container, Nodo)
        If Not node.IsLinkedToObserbableCollection Then
            node.AddItem(item)
            node.NotifyNodeChanged()
        End If

        If operations IsNot Nothing Then
            operations.OnItemOperationCompleted()
        End If
    End Sub

    <Extension()>
    Public Sub InsertNewChild(Of T)(container As INodeContainer(Of T), item As T, nodePosition As INodeReorganizable(Of T))
        Dim operations As INodeContainerOnItemOperations(Of T) = container.ItemOperations
        If operations IsNot Nothing Then
            operations.OnItemOperationStarted()
        End If

        ' The item is placed relative to nodePosition's item in the model, and relative to the
        ' nodePosition node in the tree.
        container.InsertItemInModel(item, nodePosition.Item)
        Dim node = CType(container, Nodo)
        If Not node.IsLinkedToObserbableCollection Then
            node.InsertItem(CType(nodePosition, Nodo), item)
            node.NotifyNodeChanged()
        End If

        If operations IsNot Nothing Then
            operations.OnItemOperationCompleted()
        End If
    End Sub

    <Extension()>
    Public Sub RemoveChild(Of T)(container As INodeContainer(Of T), nodeToDelete As INodeReorganizable(Of T))
        Dim operations As INodeContainerOnItemOperations(Of T) = container.ItemOperations
        If operations IsNot Nothing Then
            operations.OnItemOperationStarted()
        End If

        container.RemoveItemFromModel(nodeToDelete.Item)
        Dim node = CType(container, Nodo)
        If Not node.IsLinkedToObserbableCollection Then
            ' The node is taken out of the tree only on the unlinked path, matching the add and
            ' insert methods.
            CType(nodeToDelete, Nodo).EliminarNodo()
            node.NotifyNodeChanged()
        End If

        If operations IsNot Nothing Then
            operations.OnItemOperationCompleted()
        End If
    End Sub

    <Extension()>
    Public Sub RemoveFromParent(Of T)(reorganizable As INodeReorganizable(Of T))
        ' The parent is cast to a container of the same T, and removal goes through RemoveChild so
        ' the model and tree stay in step.
        CType(CType(reorganizable, Nodo).NodoPadre, INodeContainer(Of T)).RemoveChild(reorganizable)
    End Sub

    <Extension()>
    Public Function ChooseDroppedItem(Of T)(container As INodeContainer(Of T), droppedItem As Object) As T
        Dim reorganizable As INodeReorganizable(Of T) = Nothing
        Dim item As T = Nothing
        ' For a raw T, the tree is searched for a node already showing an equal item, so that node
        ' can be moved rather than duplicated; this search runs only once the container is
        ' initialised.
        If TypeOf droppedItem Is T Then
            Dim container_ = CType(container, Nodo)
            If container_.Inicializado Then
                reorganizable = CType(container_.TreeView.TodosLosSubNodos(Of Nodo)().
                    Where(Function(n) TypeOf n Is INodeReorganizable(Of T) AndAlso CType(n, INodeReorganizable(Of T)).Item.IsEqual(droppedItem)).FirstOrDefault(), INodeReorganizable(Of T))
            End If

            item = CType(droppedItem, T)

        ElseIf TypeOf droppedItem Is INodeReorganizable(Of T) Then
            reorganizable = CType(droppedItem, INodeReorganizable(Of T))
            item = CType(droppedItem, INodeReorganizable(Of T)).Item

        Else
            ' Otherwise the first INodeContainerCustomChooseItemOf(T, X) whose X accepts the
            ' dropped type converts the object through ChooseItem; if none matches, item stays at
            ' the default of T.
            Dim itemType As Type = droppedItem.GetType
            For Each i In container.GetType.GetGenericInterfaceImplementations(GetType(INodeContainerCustomChooseItemOf(Of ,)))
                If i.GenericTypeArguments().First() Is GetType(T) AndAlso i.GenericTypeArguments().Last().IsAssignableFrom(itemType) Then
                    item = CType(i.GetMethod("ChooseItem").Invoke(container, droppedItem), T)
                    Exit For
                End If
            Next
        End If

        ' A validator can veto the result, and a vetoed item becomes Nothing, so Drop adds
        ' nothing.
        If TypeOf container Is INodeContainerChooseItemValidator(Of T) Then
            If Not CType(container, INodeContainerChooseItemValidator(Of T)).IsValidItem(droppedItem, item) Then
                item = Nothing
            End If
        End If

        ' The old node is detached only after an item is confirmed, so a rejected drop leaves the
        ' source where it was.
        If item IsNot Nothing AndAlso reorganizable IsNot Nothing Then
            reorganizable.RemoveFromParent()
        End If

        Return item
    End Function

    <Extension()>
    Friend Sub NodeReorganizableOnDrop(node As Nodo, e As DragEventArgs)
        Dim draggingObject = DragDropHelper.DraggingObject

        ' Drops are ignored when the target is the dragged node, shows the dragged item, or lies
        ' beneath the dragged node, since that would make a cycle. Handled is set either way.
        If node IsNot draggingObject AndAlso Not node.IsMyItem(draggingObject) AndAlso Not node.ImDescendantItemOf(draggingObject) Then
            If e.IsMultiDrag Then
                ManageDropOfMultipleElements(node, e)
            Else
                ManageDropOfSingleItem(node)
            End If
        End If

        e.Handled = True
    End Sub

    Private Sub ManageDropOfSingleItem(node As Nodo)
        node.DropItem(DragDropHelper.DraggingObject)
    End Sub

    Private Sub ManageDropOfMultipleElements(node As Nodo, e As DragEventArgs)
        Dim objects As List(Of Object) = e.MultiDragValues.Cast(Of Object).ToList
        ' The order is reversed when the first object would not become a child under the current
        ' Ctrl state, that is, when the drops fall to the parent-insert path in DropItem.
        If node.AllowChildrenOf(objects.FirstOrDefault, IsCtrlKeyDown) = False Then
            objects.Reverse()
        End If

        For Each obj In objects
            If node IsNot obj AndAlso Not node.IsMyItem(obj) AndAlso Not node.ImDescendantItemOf(obj) Then
                node.DropItem(obj)
            End If
        Next
    End Sub

    <Extension()>
    Public Sub DropItem(node As Nodo, droppedItem As Object)
        ' There are two paths: the object becomes a child of node through the first container type
        ' whose Drop returns true, or it is inserted into the parent beside node through
        ' DropWithNodeFrom. Reflection supplies the generic T for each implementation.
        If node.AllowChildrenOf(droppedItem, IsCtrlKeyDown) Then
            For Each i In node.GetType.GetGenericInterfaceImplementations(GetType(INodeContainer(Of )))
                If InvokeExtensionMethod(Of Boolean)(GetType(ExtensionesDeNodeReorganizable), "Drop", New Object() {node, droppedItem}, i.GenericArgumentType) Then
                    Exit For
                End If
            Next
        ElseIf node.NodoPadre IsNot Nothing AndAlso node.NodoPadre.IsNodeReorganizable AndAlso node.NodoPadre.AllowChildrenWithNodeFromOf(droppedItem) Then
            For Each i In node.NodoPadre.GetType.GetGenericInterfaceImplementations(GetType(INodeContainer(Of )))
                If InvokeExtensionMethod(Of Boolean)(GetType(ExtensionesDeNodeReorganizable), "DropWithNodeFrom", New Object() {node.NodoPadre, droppedItem, node}, i.GenericArgumentType) Then
                    Exit For
                End If
            Next
        End If
    End Sub

    <Extension()>
    Public Function NodeReorganizableAllowChildrenOf(node As Nodo, obj As Object) As Boolean
        ' This test is public, never inverts the result and ignores the Ctrl key.
        Return AllowChildrenOf(node, obj, False)
    End Function

    <Extension()>
    Private Function AllowChildrenWithNodeFromOf(node As Nodo, obj As Object) As Boolean
        ' Moving an existing child of this node is always allowed. Otherwise the object needs a
        ' matching container implementation and must not hit RejectChildrenInAnyCase;
        ' RejectChildrenByDefault and Ctrl are not consulted here.
        Dim childrenOfNode = node.SubNodos.ToList
        If obj Is Nothing Then Return False
        If TypeOf obj Is Nodo AndAlso childrenOfNode.Contains(obj) Then Return True

        Dim assignableImplementations = GetNodeAssignableImplementationsFor(node, obj)
        If assignableImplementations.Count > 0 Then
            Dim rejectChildren = GetRejectChildren(node, assignableImplementations)

            If rejectChildren IsNot Nothing Then
                Return CBool(Not rejectChildren.GetPropertyByName("RejectChildrenInAnyCase").GetValue(node))
            Else
                Return True
            End If

        End If
        Return False
    End Function

    <Extension()>
    Private Function GetNodeAssignableImplementationsFor(node As Nodo, obj As Object) As List(Of Type)
        Dim nodeType = CType(node, Object).GetType, objectType As Type = obj.GetType
        Return nodeType.GetOnce(Function()
                                    ' Obtengo todas implementaciones de INodeReorganizable y el mismo tipo de nodo
                                    Dim reorganizableImplementations = objectType.GetGenericInterfaceImplementations(GetType(INodeReorganizable(Of )))
                                    ' The candidate types are the object's own type plus every T
                                    ' it is INodeReorganizable(Of T) of, so a node that is
                                    ' INodeReorganizable(Of Column) counts as a Column. A
                                    ' container implementation qualifies when its T, or the X of a
                                    ' custom chooser, is assignable from any candidate.
                                    Dim reorganizableInterfaces = {objectType}.Concat(reorganizableImplementations.Select(Function(t) t.GenericArgumentType))
                                    Dim assignableImplementations As List(Of Type) = New List(Of Type)
                                    For Each implementation In nodeType.GetGenericInterfaceImplementations(GetType(INodeContainer(Of )))
                                        If reorganizableInterfaces.Any(Function(t) implementation.GenericArgumentType.IsAssignableFrom(t)) Then
                                            assignableImplementations.Add(implementation)
                                        End If
                                    Next
                                    For Each implementation In nodeType.GetGenericInterfaceImplementations(GetType(INodeContainerCustomChooseItemOf(Of ,)))
                                        If reorganizableInterfaces.Any(Function(t) implementation.GenericTypeArguments().Last().IsAssignableFrom(t)) Then
                                            assignableImplementations.Add(implementation)
                                        End If
                                    Next
                                    Return assignableImplementations
                                End Function, $"{NameOf(AllowChildrenOf)}({objectType.FullName})")
    End Function

    Private Function GetRejectChildren(node As Nodo, assignableImplementations As IEnumerable(Of Type)) As Type
        ' Returns the first INodeContainerRejectChildren(Of R) whose R equals the first type
        ' argument of some qualifying implementation, or Nothing.
        Return CType(node, Object).GetType.GetGenericInterfaceImplementations(GetType(INodeContainerRejectChildren(Of ))).
            EmptyIfNull().Where(Function(rejet) assignableImplementations.Any(Function(ass) ass.GenericTypeArguments.First() Is rejet.GenericArgumentType)).FirstOrDefault()
    End Function

    <Extension()>
    Private Function AllowChildrenOf(node As Nodo, obj As Object, inverseResult As Boolean) As Boolean
        If obj Is Nothing Then Return False

        Dim assignableImplementations = GetNodeAssignableImplementationsFor(node, obj)

        If assignableImplementations.Count > 0 Then
            Dim rejectChildren = GetRejectChildren(node, assignableImplementations)

            If rejectChildren IsNot Nothing Then
                ' With a reject interface, AllowChildren decides; without one, the object is
                ' accepted unless inverseResult is set, so holding Ctrl refuses it.
                Return InvokeExtensionMethod(Of Boolean)(GetType(ExtensionesDeNodeReorganizable), "AllowChildren", New Object() {node, inverseResult}, rejectChildren.GenericArgumentType)
            End If
            Return Not inverseResult
        End If
        Return False
    End Function

    <Extension()>
    Public Function AllowChildren(Of T)(reject As INodeContainerRejectChildren(Of T), inverseResult As Boolean) As Boolean
        ' For example, with RejectChildrenByDefault true the result is false when Ctrl is up and
        ' true when Ctrl is down, while RejectChildrenInAnyCase forces false either way.
        If reject.RejectChildrenInAnyCase Then
            Return False
        End If

        Dim allow = Not reject.RejectChildrenByDefault
        If inverseResult Then
            Return Not allow
        End If
        Return allow
    End Function

    <Extension()>
    Private Function IsMyItem(node As Nodo, droppedItem As Object) As Boolean
        For Each iReorg In node.GetType.GetGenericInterfaceImplementations(GetType(INodeReorganizable(Of )))
            ' This compares by reference with Is, unlike ChooseDroppedItem, which matches items
            ' with IsEqual.
            If iReorg.GetPropertyByName("Item").GetValue(node) Is droppedItem Then Return True
        Next

        Return False
    End Function

    <Extension()>
    Public Function Drop(Of T)(container As INodeContainer(Of T), droppedItem As Object) As Boolean
        ' Returning False when nothing is accepted or chosen lets DropItem try the node's next
        ' container type.
        If AllowChildrenOf(container, droppedItem, IsCtrlKeyDown) Then
            Dim item = container.ChooseDroppedItem(droppedItem)

            If item IsNot Nothing Then
                container.AddNewChild(item)
                Return True
            End If
        End If
        Return False
    End Function

    <Extension()>
    Public Function DropWithNodeFrom(Of T)(container As INodeContainer(Of T), droppedItem As Object, nodefrom As INodeReorganizable(Of T)) As Boolean
        ' This uses the sibling rule of AllowChildrenWithNodeFromOf rather than the Ctrl-dependent
        ' test, then inserts at nodefrom's position.
        If AllowChildrenWithNodeFromOf(container, droppedItem) Then
            Dim item = container.ChooseDroppedItem(droppedItem)

            If item IsNot Nothing Then
                container.InsertNewChild(item, nodefrom)
                Return True
            End If
        End If
        Return False
    End Function

    <Extension()>
    Private Function ImDescendantItemOf(node As Nodo, item As Object) As Object
        ' For a Nodo the ancestry is checked directly; for a raw item, the first node in the tree
        ' holding it is used, and False is returned when none holds it.
        If TypeOf item Is Nodo Then
            Return node.ImDescendantOf(CType(item, Nodo))
        Else
            Dim foundNode = node.TreeView.TodosLosSubNodos(Of Nodo)().FirstOrDefault(Function(n) n.IsMyItem(item))
            If foundNode IsNot Nothing Then
                Return node.ImDescendantOf(foundNode)
            End If
        End If

        Return False
    End Function

End Module
