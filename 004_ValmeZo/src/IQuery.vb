''' <summary>
''' A query made of its columns, optional predicates, a final filter expression and a top filter.
''' Predicates carries Sql.DontSerializeEmpty, and the read-only ParameterDependent is marked
''' Sql.NoSerialize.
''' </summary>
<Sql.SDL("QUERY")>
<Sql.DontSerializeDefaultValue>
Public Interface IQuery
    Property Columns As IEnumerable(Of IQueryColumn)
    <Sql.DontSerializeEmpty> Property Predicates As IEnumerable(Of IQueryPredicateBase)
    <Sql.NoSerialize> ReadOnly Property ParameterDependent As IParameterDependent
    Property FinalFilter As Sql.IExpression
    Property TopFilter As TopFilter
End Interface
