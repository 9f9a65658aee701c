Imports Sydadex.Sql

''' <summary>
''' A business item together with the values selected for it (in a grid, a chart or the catalog
''' explorer); it becomes a predicate that keeps only those values.
''' </summary>
Public Class ObjetoFiltrado

    Public Sub New(objeto As ICommonBusinessItem, filtros As IEnumerable(Of Object))
        Me.Objeto = objeto
        ' A Nothing selection counts as no values.
        Me.Filtros = If(filtros Is Nothing, New List(Of Object), filtros.ToList)
    End Sub

    Public ReadOnly Property Objeto As ICommonBusinessItem

    ''' <summary>
    ''' The selected values; DBNull stands for the empty value.
    ''' </summary>
    Public ReadOnly Property Filtros As List(Of Object)

    Public Overrides Function ToString() As String
        Return $"{Objeto?.Name} ({String.Join(", ", Filtros)})"
    End Function
End Class
