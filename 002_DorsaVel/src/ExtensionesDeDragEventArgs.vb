' Reads multi-item drag payloads stored under the DragDropHelper.MultiDrag type key. IsMultiDrag
' tests whether that key holds data, and the untyped MultiDragValues returns it as a plain
' sequence.
Imports System.Linq.Expressions
Imports System.Windows

Public Module ExtensionesDeDragEventArgs

    <System.Runtime.CompilerServices.Extension()>
    Public Function IsMultiDrag(e As DragEventArgs) As Boolean
        Return e.Data.GetData(GetType(DragDropHelper.MultiDrag)) IsNot Nothing
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function MultiDragValues(e As DragEventArgs) As System.Collections.IEnumerable
        Return DirectCast(e.Data.GetData(GetType(DragDropHelper.MultiDrag)), System.Collections.IEnumerable)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Iterator Function MultiDragValues(Of T)(e As DragEventArgs) As IEnumerable(Of T)
        ' Items that are not of type T are skipped, so a mixed drag yields only the matching ones.
        For Each item In e.MultiDragValues().Cast(Of Object)().Where(Function(it) TypeOf it Is T)
            Yield CType(item, T)
        Next
    End Function
End Module
