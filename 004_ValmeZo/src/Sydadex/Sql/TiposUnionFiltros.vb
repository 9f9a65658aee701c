Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' How the predicates of a set are joined; the name is written in the SQL as the joining
    ''' keyword. Y is the Spanish name of And. Ninguna (no union chosen) joins as And, the
    ''' default of a set of predicates, so its value writes And.
    ''' </summary>
    Public Enum TiposUnionFiltros
        [And] = 1
        Ninguna = [And]
        [Or]
    End Enum
End Namespace
