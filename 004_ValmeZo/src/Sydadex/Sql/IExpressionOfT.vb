Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' An expression whose evaluation is converted to T.
    ''' </summary>
    Public Interface IExpression(Of T)
        Inherits IExpression, IExpressionOfValue
    End Interface
End Namespace
