Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' How an expression applies its own WHERE clause (ExtensionesDeFilterType gives the keyword).
    ''' </summary>
    Public Enum FilterType
        None
        Where
        FilterBy
        CaseWhen
        _and
        Selector
        Dimension
        RowOnly
    End Enum
End Namespace
