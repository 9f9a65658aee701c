Imports ValmeZo
Imports Sydadex.Sql

''' <summary>
''' Catalogs used on the ODBC source (PostgreSQL): a filter on an item with no data type read as text,
''' and catalog views deployed after the views their queries read.
''' </summary>
<Collection("ODBC database")>
Public Class CatalogViewsProbeTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub AFilterOnAnItemWithoutDataTypeWhoseDefinitionNamesItReadsAsText()
        Dim ciudad = CatalogQueryTests.Catalog().AllBusinessItems.Single(Function(bi) bi.Name = "Ciudad")
        Assert.Matches("^Ciudad .+ Madrid.+Sevilla", New Predicate(New ObjetoFiltrado(ciudad, {"Madrid", "Sevilla"})).ToReadableString)
    End Sub
End Class
