Imports System.Data
Imports System.IO
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' A report (dashboard file, .rep) with a data panel over a catalog query, saved as the report designer
''' saves it and opened again through its report definition.
''' </summary>
<Collection("ODBC database")>
Public Class ReportFileTests
    Inherits OdbcDatabaseTests

    ''' <summary>The catalog of the catalog query tests, saved in its file.</summary>
    Private MustInherit Class Catalogs
        Inherits CatalogQueryTests
        Shared Function SavedCatalog() As FileInfo
            Return CatalogFile()
        End Function
    End Class

    <Fact>
    Public Sub AReportSavedAndOpenedAgainKeepsTheQueryPanelsOfItsSheets()
        Dim catalogFile = Catalogs.SavedCatalog()
        Dim dashboard As New Dashboard(catalogFile)
        dashboard.NewReport().Sheets.First.NuevoPanel("SELECT [Ciudad], [Importe] FROM DATABASE [Ventas] WHERE [Pais] = 'Francia'")
        Dim file As New FileInfo(Path.ChangeExtension(catalogFile.FullName, ".rep"))
        Assert.True(dashboard.SaveAs(file.ToFileLocation))
        Dim panel = New ReportDefinition(file.ToFileLocation).ReadDocument().AllPanels.Single()
        panel.ExcuteAsync()
        file.Delete()
        catalogFile.Delete()
        Assert.Equal({"Lyon|100.00"}, panel.DataTable.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
    End Sub
End Class
