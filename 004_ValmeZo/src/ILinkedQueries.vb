Imports Sydadex.Sql

''' <summary>
''' Set of linked queries of a printable report, sharing its catalog, parameters and filters.
''' </summary>
<SDL("LINKED QUERIES")>
Public Interface ILinkedQueries
    Inherits IContainer(Of ILinkedQuery), PredicateBase.IInyectarCatalgo, PredicateBase.IInyectarPrametros
    Shadows Property Catalog As ICommonCatalog
    Shadows Property ParameterDependent As IParameterDependent
    Property Predicates As IEnumerable(Of IQueryPredicateBase)
End Interface
