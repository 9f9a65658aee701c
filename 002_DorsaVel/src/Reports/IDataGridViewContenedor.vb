' Contract for a grid's container: it supplies the adorner visual and handles drag-over events the
' grid leaves unhandled.
Imports System.Windows
Imports System.Windows.Media

Namespace Reports

    Public Interface IDataGridViewContenedor
        ReadOnly Property AdornerArea As Visual
        Sub Grid_PreviewDragOverUnHandled(sender As Object, e As DragEventArgs)
    End Interface

End Namespace
