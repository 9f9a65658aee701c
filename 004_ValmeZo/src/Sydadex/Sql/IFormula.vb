Namespace Global.Sydadex.Sql
    ''' <summary>An item defined by an expression of the language (a calculated item).</summary>
    Public Interface IFormula
        Property Definition As IExpression
    End Interface
End Namespace
