' Stand-in for DevExpress.Xpf.Grid (DevExpress WPF Data Grid and TreeList): block cell selection of TableView and TreeListView, on the row selection of the stand-in grid.

Namespace DevExpress.Xpf.Grid

  Partial Public Class TableView
    ''' <summary>Selects the cells from the start row and column to the end row and column (the rows of the block: the stand-in selects whole rows).</summary>
    Public Sub SelectCells(startRowHandle As Integer, startColumn As ColumnBase, endRowHandle As Integer, endColumn As ColumnBase)
      CellBlock.Select(DataControl, startRowHandle, endRowHandle, True)
    End Sub
    ''' <summary>Unselects the cells from the start row and column to the end row and column.</summary>
    Public Sub UnselectCells(startRowHandle As Integer, startColumn As ColumnBase, endRowHandle As Integer, endColumn As ColumnBase)
      CellBlock.Select(DataControl, startRowHandle, endRowHandle, False)
    End Sub
  End Class

  Partial Public Class TreeListView
    ''' <summary>Selects the cells from the start row and column to the end row and column (the rows of the block).</summary>
    Public Sub SelectCells(startRowHandle As Integer, startColumn As ColumnBase, endRowHandle As Integer, endColumn As ColumnBase)
      CellBlock.Select(DataControl, startRowHandle, endRowHandle, True)
    End Sub
    ''' <summary>Unselects the cells from the start row and column to the end row and column.</summary>
    Public Sub UnselectCells(startRowHandle As Integer, startColumn As ColumnBase, endRowHandle As Integer, endColumn As ColumnBase)
      CellBlock.Select(DataControl, startRowHandle, endRowHandle, False)
    End Sub
  End Class

  Friend Module CellBlock
    Friend Sub [Select](grid As DataControlBase, fromHandle As Integer, toHandle As Integer, selected As Boolean)
      If grid Is Nothing Then Return
      For handle = Math.Min(fromHandle, toHandle) To Math.Max(fromHandle, toHandle)
        If selected Then grid.SelectItem(handle) Else grid.UnselectItem(handle)
      Next
    End Sub
  End Module

End Namespace
