Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' A variable repository that also gives its variables as a dictionary and applies them to
    ''' statements.
    ''' </summary>
    Public Interface IExpressionProvider
        Inherits IVariableRepository
        Function GetIfExists(key As String) As IExpression
        ReadOnly Property ExpressionDictionary As ExpressionDictionary
        Function ApplyValues(query As ScriptNode) As IStatement
    End Interface
End Namespace
