''' <summary>
''' Stores a selected row as the SQL-formatted text of each column's filter alias. Es matches
''' another row by comparing those texts, and FiltroDe turns them into conditions joined by AND.
''' </summary>
Public Class Fila
    Inherits Dictionary(Of QueryColumn, String)
    Private ReadOnly DatosFila As DataRow

    Sub New(columnas As IEnumerable(Of QueryColumn), row As DataRow)
        Me.DatosFila = row
        For Each col In columnas
            Add(col, row.ToSqlFormat(col.AliasForFilter))
        Next
    End Sub

    Public Function Es(row As DataRow) As Boolean
        Return Keys.All(Function(Key) row.ToSqlFormat(Key.AliasForFilter) = Me(Key))
    End Function

    Public Function FiltroDe(columnas As IEnumerable(Of QueryColumn)) As String
        Return String.Join(" AND ", columnas.Select(Function(col) FiltroDe(col)))
    End Function

    Public Function FiltroDe(columna As QueryColumn) As String
        Dim col As String = columna.SydadexSqlForFilter
        Dim val As String = Me(columna)
        ' A value formatted as NULL becomes IS NULL, because =NULL matches nothing in SQL.
        Return String.Format(If(val = "NULL", "{0} IS NULL", "{0}={1}"), col, val)
    End Function

End Class
