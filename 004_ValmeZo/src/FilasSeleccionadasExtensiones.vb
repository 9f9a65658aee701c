' Yields the WHERE conditions imposed by the selected rows, one string per condition. Only enabled
' columns marked to filter when selected are used. A column with one distinct value across the
' selection gives a plain equality. If just one column varies, it becomes an IN list. If several
' vary, each row becomes its own parenthesized AND group, and those groups are joined by OR.
Imports Crono.Sql

Partial Public Class FilasSeleccionadas

    Friend Iterator Function SydadexSql() As IEnumerable(Of String)
        ' Obtenemos las columnas que van a imponer filtros
        Dim columnasQueFiltran As List(Of QueryColumn) = Columnas.Where(Function(col) col.IsFilteringWhenSelected AndAlso col.IsEnabled).ToList
        If Not columnasQueFiltran.Count = 0 And Not Count = 0 Then
            Dim g As New List(Of QueryColumn)
            For Each c In columnasQueFiltran
                If ValoresDistintosEn(c).Count = 1 Then
                    Yield Me.First.FiltroDe(c)
                Else
                    g.Add(c)
                End If
            Next

            If g.Count = 1 Then
                Dim col = g.Single
                Dim l As List(Of String) = ValoresDistintosEn(col).ToList
                ' NULL never matches inside IN, so it is tested separately with IS NULL.
                If l.Contains("NULL") Then
                    Yield $"({col.SydadexSqlForFilter} IS NULL OR {col.SydadexSqlForFilter} IN ({String.Join(",", l.Where(Function(v) v <> "NULL"))}))"
                Else
                    Yield $"{col.SydadexSqlForFilter} IN ({String.Join(",", l)})"
                End If
            ElseIf g.Count > 1 Then
                Yield "(" & vbCrLf & Tabulado(String.Join(vbCrLf & "OR", Me.Select(Function(fila) fila.FiltroDe(g).Entreparentesis))) & vbCrLf & ")"
            End If

        End If
    End Function
End Class
