''' <summary>
''' Holds a catalog with its string and user forms, plus load, update and error hooks.
''' </summary>
Public Interface ICatalogLoader
    Property Catalog As ICommonCatalog
    Property CatalogString As String
    Property UserCatalog As String
    Sub ReadCatalogString()
    Sub PerformLoadTask()
    Sub OnCatalogUpdated()
    Sub OnReloadIfNeededError()
End Interface
