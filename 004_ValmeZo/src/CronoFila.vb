''' <summary>
''' One row of a CronoTabla: the values of the DataRow by column name (ignoring case), DBNull read
''' as Nothing, with the row itself.
''' </summary>
Public Class CronoFila
    Inherits Dictionary(Of String, Object)

    Sub New(row As DataRow)
        MyBase.New(StringComparer.OrdinalIgnoreCase)
        Me.Row = row
        For Each col As DataColumn In row.Table.Columns
            Me(col.ColumnName) = If(row.IsNull(col), Nothing, row(col))
        Next
    End Sub

    ReadOnly Property Row As DataRow

End Class
