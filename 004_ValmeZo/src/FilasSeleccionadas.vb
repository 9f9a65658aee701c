Public Class FilasSeleccionadas
    Inherits List(Of Fila)
    Private ReadOnly Columnas As List(Of QueryColumn)
    ' Usada para sincronizar
    Friend DataRowsIniciales As List(Of DataRow)

    ''' <summary>
    ''' The rows selected in the result of the query, read through the columns that can filter.
    ''' </summary>
    Public Sub New(query As Query, rows As IEnumerable(Of DataRow))
        Me.New(query.Columns.Cast(Of QueryColumn).Where(Function(c) c.AllowFiltering).ToList, rows)
    End Sub

    Public Sub New(columns As List(Of QueryColumn), rows As IEnumerable(Of DataRow))
        Me.Columnas = columns
        AddRange(rows.Select(Function(r) New Fila(columns, r)))
        DataRowsIniciales = rows.ToList
    End Sub

    ''' <summary>
    ''' True if any selected Fila matches the row in all of its columns.
    ''' </summary>
    Public Function EstaSeleccionado(row As DataRow) As Boolean
        Return Me.Any(Function(f) f.Es(row))
    End Function

    ''' <summary>
    ''' Values are SQL literal text, so they sort as text: "10" comes before "9".
    ''' </summary>
    Private Function ValoresDistintosEn(columna As QueryColumn) As IEnumerable(Of String)
        Return Me.Select(Function(row) New With {row, .s = row(columna)}).OrderBy(Function(a) a.s).Select(Function(a) a.s).Distinct
    End Function

End Class
