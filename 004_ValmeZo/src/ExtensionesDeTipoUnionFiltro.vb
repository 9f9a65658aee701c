' Joins predicates into one text, each wrapped in parentheses when needed. Each predicate after
' the first starts on a new line, preceded by the union type's enum name and a space.
Imports Sydadex.Sql

Public Module ExtensionesDeTipoUnionFiltro
    
    <Runtime.CompilerServices.Extension>
    Public Function ConcatFilters(tipoFiltro As TiposUnionFiltros, predicates As IEnumerable(Of PredicateBase)) As String
        Dim union = String.Format("{0}{1} ", vbCrLf, tipoFiltro.ToString)
        Return String.Join(union, predicates.Select(Function(p) p.SydadexSqlWithParentesisIfNeeded))
    End Function
    
End Module
