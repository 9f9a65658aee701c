Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Element that belongs to one catalog.
    ''' </summary>
    Public Interface ICatalogChild
        Property Catalog As ICatalog
    End Interface
End Namespace
