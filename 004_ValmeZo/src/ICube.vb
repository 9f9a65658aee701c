' A CUBE with a guid, source catalog, connection and items, plus predicates held both as one
' ISydadexConsulta and as a predicate list.
Imports Sydadex.Sql

<SDL("CUBE")>
Public Interface ICube
    Property Guid As String
    Property SourceCatalogLocation As FileLocation
    Property Connection As IDataSource
    Property CubeItems As List(Of ICubeItem)
    Property Predicates As ISydadexConsulta
    Property CubePredicates As IEnumerable(Of IQueryPredicateBase)

End Interface
