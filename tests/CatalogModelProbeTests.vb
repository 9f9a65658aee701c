Imports System.Data
Imports System.IO
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' The catalog of the catalog query tests as its user keeps it: a query saved and opened again after
''' items of the catalog were renamed, and the documentation pages of the catalog.
''' </summary>
<Collection("ODBC database")>
Public Class CatalogModelProbeTests
    Inherits OdbcDatabaseTests

    ''' <summary>The saved query names its items with their guids, in its columns and in its WHERE.</summary>
    <Theory>
    <InlineData("Pais")>
    <InlineData("Cliente")>
    Public Sub ASavedQueryRunsAfterItsItemIsRenamed(renamed As String)
        Dim cat = CatalogQueryTests.Catalog()
        Dim text = New Query(cat, "SELECT [Cliente], [Importe] FROM DATABASE [Ventas] WHERE [Pais] = 'Francia'").SydadexSerialize()
        cat.GetBusinessItemByName(renamed).Name = "Nuevo nombre"
        Dim read = text.SydadexDeserialize(Of Query)()
        read.Catalog = cat
        Dim dt = cat.ExecuteQuery(New SydadexSqlExecutionRequest(read.SydadexSql, cat.EngineContext))
        Assert.Equal({"Eva|100.00"}, dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
    End Sub

    <Fact>
    Public Sub TheDocumentationPageOfACatalogListsItsItems()
        Dim cat = CatalogQueryTests.Catalog()
        Dim docs = Directory.CreateTempSubdirectory("catalog-docs")
        cat.DocumentationLocation = docs.ToDirectoryLocation
        cat.WriteDocumentation("Ventas por cliente")
        Dim page = cat.GenerateDocumentationFile
        docs.Delete(True)
        Assert.Contains("Importe", IO.File.ReadAllText(page.FullName))
    End Sub

    <Fact>
    Public Sub ClearingTheDocumentationOfAnItemKeepsThatOfItsFolder()
        Dim cat = CatalogQueryTests.Catalog()
        Dim docs = Directory.CreateTempSubdirectory("catalog-docs")
        cat.DocumentationLocation = docs.ToDirectoryLocation
        cat.GetBusinessItemByName("Clientes").WriteDocumentation("Quien compra")
        cat.GetBusinessItemByName("Cliente").WriteDocumentation("Nombre del cliente")
        cat.GetBusinessItemByName("Cliente").WriteDocumentation("")
        Dim folderText = cat.ReadDocumentationOf(CType(cat.GetBusinessItemByName("Clientes"), IDocumentableTreeItem))
        docs.Delete(True)
        Assert.Equal("Quien compra", folderText)
    End Sub

End Class
