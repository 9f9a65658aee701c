Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Where the variables of a run are looked up by name.
    ''' </summary>
    Public Interface IVariableRepository
        Function ContainsKey(key As String) As Boolean
        Function Item(key As String) As IExpression
    End Interface
End Namespace
