' Declares the two kinds of node in a filter tree, both of them IQueryPredicateBase. A simple
' predicate compares a left expression, which has its own nested predicates, through an operator
' against a list of expressions. A multi-predicate joins its SubPredicates with a single union
' type, and because those are IQueryPredicateBase too, groups can nest inside groups.
#Region "PREDICATES"

<Sql.SDL("QUERY PREDICATE", Sql.SerializationModes.Economy)>
<Sql.SerializationPriority(Sql.SerializationPriorities.High)>
Public Interface IQueryPredicate
    Inherits IQueryPredicateBase
    Property LeftPart As Sql.IExpression
    Property LeftPartPredicates As IEnumerable(Of IQueryPredicateBase)
    Property [Operator] As Sql.OperatorType
    Property Expressions As IEnumerable(Of Sql.IExpression)
End Interface

<Sql.SDL("QUERY MULTIPREDICATE", Sql.SerializationModes.Economy)>
<Sql.SerializationPriority(Sql.SerializationPriorities.High)>
Public Interface IQueryMultiPredicate
    Inherits IQueryPredicateBase
    Property UnionType As Sql.TiposUnionFiltros
    Property SubPredicates As IEnumerable(Of IQueryPredicateBase)
End Interface

#End Region
