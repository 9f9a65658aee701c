''' <summary>
''' Wraps a DataTable as a list holding one CronoFila per row, in row order, while keeping the table
''' itself.
''' </summary>
Public Class CronoTabla : Inherits List(Of Object)
    Property DataTable As DataTable

    Sub New(table As DataTable)
        Me.DataTable = table
        Dim rowsEnumerator = table.Rows.GetEnumerator
        Do While rowsEnumerator.MoveNext
            Dim row = DirectCast(rowsEnumerator.Current, DataRow)
            Me.Add(New CronoFila(row))
        Loop
    End Sub

End Class
