Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' How the predicates of a set are joined; the name is written in the SQL as the joining
    ''' keyword. Y is the Spanish name of And.
    ''' </summary>
    Public Enum TiposUnionFiltros
        Ninguna
        [And]
        [Or]
    End Enum
End Namespace
