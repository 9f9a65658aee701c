Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' What the parser accepts and the variables it knows while transpiling.
    ''' </summary>
    Public Interface IParseOptions
        Property Variables As IEnumerable(Of ISqlVariable)
        Property AllowCrossJoins As Boolean
        Property SqlDialect As SqlDialect
    End Interface
End Namespace
