Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

''' <summary>Contains extension methods for the IContainer and the IContainer(Of T) generic.</summary>
Public Module ExtensionesDeIContainerOf

#Region "IContainer(Of T)"

#Region "Elements"

    <Extension()>
    Public Sub AddItem(Of T)(container As IContainer(Of T), o As T)
        ' Items is reassigned with Attach's result rather than changed in place.
        container.Items = container.Items.Attach(o)
    End Sub

    ''' <summary>Inserts the specified object after the specified position with no limit of elements.</summary>
    <Runtime.CompilerServices.Extension()>
    Public Sub InsertItem(Of T)(container As IContainer(Of T), o As T, posicion As T)
        Dim list = container.Items.ToList()
        ' IndexOf gives -1 when posicion is absent, so o is then inserted at the start of the
        ' list.
        list.Insert(list.IndexOf(posicion) + 1, o)
        container.Items = list
    End Sub

    ''' <summary>Replace the oldItem object with the newItem object.</summary>
    <Runtime.CompilerServices.Extension()>
    Public Sub ReplaceItem(Of T)(container As IContainer(Of T), newItem As T, oldItem As T)
        Dim list = container.Items.ToList()
        ' newItem takes oldItem's index and Remove then drops the first occurrence of oldItem,
        ' which now sits just after it. If oldItem is absent, Insert at -1 throws
        ' ArgumentOutOfRangeException.
        list.Insert(list.IndexOf(oldItem), newItem)
        list.Remove(oldItem)
        container.Items = list
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Sub RemoveItem(Of T)(container As IContainer(Of T), o As T)
        ' Every item IsEqual to o is removed, not only the first. Items becomes a deferred
        ' Where query over the previous sequence.
        container.Items = container.Items.Where(Function(obj) Not obj.IsEqual(o))
    End Sub

    ''' <summary>Returns the parent of the specified child. If the item is container and it's contained in his content then it returns container.</summary>
    <Extension()>
    Public Function FindParentOf(Of T As IContainer(Of T))(container As IContainer(Of T), item As T) As IContainer(Of T)

        ' A container equal to the item is not reported as its own parent. The search is
        ' depth-first and the first match wins.
        If Not container.Items.IsNullOrEmpty AndAlso Not container.Equals(item) Then
            If container.Items.Contains(item) Then
                Return container
            Else
                For Each element In container.Items
                    Dim parentOfItem = element.FindParentOf(item)
                    If parentOfItem IsNot Nothing Then
                        Return parentOfItem
                    End If
                Next
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>Returns the container itself followed by its child items recursively (even if the child is not directly in the container, the extracted
    ''' elements of the child are taken as item of the container).</summary>
    <Extension()>
    Public Iterator Function AllItems(Of T As IContainer(Of T))(container As IContainer(Of T)) As IEnumerable(Of T)

        If container Is Nothing Then
            Return
        End If
        ' The container is yielded before its children (pre-order), and it must itself be a T
        ' for this cast.
        Yield CType(container, T)
        For Each child In container.Items.EmptyIfNull
            For Each item In child.AllItems
                Yield item
            Next
        Next
    End Function

    <Extension()>
    Public Iterator Function AllDescendants(Of T As IContainer(Of T))(container As IContainer(Of T)) As IEnumerable(Of T)

        ' Unlike AllItems, the container itself is not yielded.
        For Each child In container.Items.EmptyIfNull
            Yield child
            For Each item In child.AllDescendants
                Yield item
            Next
        Next
    End Function

#End Region

#End Region

End Module
