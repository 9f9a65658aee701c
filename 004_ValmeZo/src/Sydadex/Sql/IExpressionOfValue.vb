Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Non generic side of IExpression(Of T): the untyped expression and the type it yields.
    ''' </summary>
    Public Interface IExpressionOfValue
        ''' <summary>The expression; Nothing when the value is a fixed one (ObjectValue).</summary>
        Property Expression As IExpression
        ''' <summary>A fixed value held instead of an expression.</summary>
        Property ObjectValue As Object
        ReadOnly Property ValueType As Type
    End Interface
End Namespace
