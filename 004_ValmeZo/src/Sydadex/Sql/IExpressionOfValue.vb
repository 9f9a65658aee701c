Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Non generic side of IExpression(Of T): the untyped expression and the type it yields.
    ''' </summary>
    Public Interface IExpressionOfValue
        ReadOnly Property Expression As IExpression
        ReadOnly Property ValueType As Type
    End Interface
End Namespace
