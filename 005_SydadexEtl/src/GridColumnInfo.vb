' Describes one grid column. Its constructor uses the field path as the Id, which is how saved
' settings find their default column. CopyValuesFrom copies only sort order, sort index, width and
' visibility. Name, Field, DisplayFormat and CellTemplate therefore always come from the defaults,
' even when settings are saved.
Imports DevExpress.Data

Public Class GridColumnInfo
    Implements IGridColumnInfo

    Property Id As String Implements IGridColumnInfo.Id
    Property Name As String
    Property Field As String
    Property DisplayFormat As String
    Property CellTemplate As System.Windows.DataTemplate
    Property SortOrder As ColumnSortOrder = ColumnSortOrder.None Implements IGridColumnInfo.SortOrder
    ''' <summary>
    ''' A SortIndex of -1 together with SortOrder None leaves the column unsorted.
    ''' </summary>
    Property SortIndex As Integer = -1 Implements IGridColumnInfo.SortIndex
    Property Width As Double = Double.NaN Implements IGridColumnInfo.Width
    Property Visible As Boolean = True Implements IGridColumnInfo.Visible

    Public Sub New()
    End Sub

    Public Sub New(ByVal name As String, ByVal field As String)
        Me.Name = name
        Me.Field = field
        ' The Id equals the field, so two columns bound to the same field cannot both be defaults.
        Me.Id = field
    End Sub
    Public Sub CopyValuesFrom(column As GridColumnInfo)
        Me.SortIndex = column.SortIndex
        Me.SortOrder = column.SortOrder
        Me.Width = column.Width
        Me.Visible = column.Visible
    End Sub
End Class
