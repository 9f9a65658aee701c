Imports Sydadex.Sql

''' <summary>
''' Common base of the query predicates and multipredicates.
''' </summary>
Public Interface IQueryPredicateBase
End Interface
