' Contracts for containers that add, insert and remove items in their model, with optional
' extensions for choosing an item from another object, validating items, bracketing operations and
' rejecting children. An In parameter makes a container of a base type usable where one of a
' derived type is expected.
Imports MindFusion.Diagramming.Wpf

Public Interface INodeContainer(Of In T)

    Sub AddItemInModel(ByVal item As T)

    Sub InsertItemInModel(ByVal item As T, ByVal indexItem As T)

    Sub RemoveItemFromModel(ByVal item As T)

End Interface

Public Interface INodeContainerCustomChooseItemOf(Of T1, T2)
    Inherits INodeContainer(Of T1)

    Function ChooseItem(ByVal obj As T2) As T1

End Interface

Public Interface INodeContainerChooseItemValidator(Of In T)
    Inherits INodeContainer(Of T)

    Function IsValidItem(ByVal initialObject As Object, ByVal item As T) As Boolean

End Interface

Public Interface INodeContainerOnItemOperations(Of In T)
    Inherits INodeContainer(Of T)

    Sub OnItemOperationStarted()
    Sub OnItemOperationCompleted()

End Interface

Public Interface INodeContainerRejectChildren(Of T)
    Inherits INodeContainer(Of T)

    ReadOnly Property RejectChildrenByDefault As Boolean
    ReadOnly Property RejectChildrenInAnyCase As Boolean

End Interface
