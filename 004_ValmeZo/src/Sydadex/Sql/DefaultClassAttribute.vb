Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Marks the class chosen when several classes of the product serve one type (for example the
    ''' default editor of IExpressionOfValue among the expression editors): the service locator
    ''' takes it instead of failing on the ambiguity.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class, Inherited:=False)>
    Public NotInheritable Class DefaultClassAttribute
        Inherits Attribute
    End Class

End Namespace
