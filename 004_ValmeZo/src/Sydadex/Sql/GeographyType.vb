Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Qué dato geográfico guarda un elemento de negocio, para situarlo en un mapa.
    ''' </summary>
    Public Enum GeographyType
        None
        Country
        State
        County
        City
        PostalCode
        Address
        Latitude
        Longitude
    End Enum

End Namespace
