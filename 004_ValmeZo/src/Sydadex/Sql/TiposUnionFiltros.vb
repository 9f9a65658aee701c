Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' How the predicates of a set are joined; the name is written in the SQL as the joining
    ''' keyword. Y is the Spanish name of And. And is the default value (0), so a set whose union
    ''' is reset to Nothing joins as And; Ninguna (no union chosen) joins as And too.
    ''' </summary>
    Public Enum TiposUnionFiltros
        [And]
        Ninguna = [And]
        [Or]
    End Enum
End Namespace
