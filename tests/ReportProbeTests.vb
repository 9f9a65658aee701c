Imports System.Data
Imports System.IO
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' Reports as a user keeps and uses them, over the catalog of the catalog query tests on the ODBC source:
''' a panel reading the report's parameters, saved and opened again; the panel after another showing the rows
''' that panel keeps (an OR filter on either, a top filter, a QUALIFY);
''' a filter ORing a measure with a dimension.
''' </summary>
<Collection("ODBC database")>
Public Class ReportProbeTests
    Inherits OdbcDatabaseTests

    ''' <summary>The catalog of the catalog query tests, saved in its file.</summary>
    Friend MustInherit Class Catalogs
        Inherits CatalogQueryTests
        Shared Function SavedCatalog() As FileInfo
            Return CatalogFile()
        End Function
    End Class

    <Fact>
    Public Sub APanelReadingTheParametersOfItsReportRunsWithTheirValues()
        Dim catalogFile = Catalogs.SavedCatalog()
        Dim dashboard As New Dashboard(catalogFile)
        dashboard.Parameters = {New Parameter With {.Key = "@ciudad", .ValueSql = "'Sevilla'"}, New Parameter With {.Key = "@minimo", .ValueSql = "14"}}
        dashboard.NewReport().Sheets.First.NuevoPanel("SELECT [Cliente], [Importe] FROM DATABASE [Ventas] WHERE [Ciudad] = @ciudad AND [Importe] > @minimo")
        Dim file As New FileInfo(Path.ChangeExtension(catalogFile.FullName, ".rep"))
        Assert.True(dashboard.SaveAs(file.ToFileLocation))
        Dim panel = New ReportDefinition(file.ToFileLocation).ReadDocument().AllPanels.Single()
        panel.ExcuteAsync()
        file.Delete()
        catalogFile.Delete()
        Assert.Null(panel.UltimoLog.Exception)
        Assert.Equal({"Andrés|15.00", "Luis|60.00"}, panel.DataTable.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).Order)
    End Sub

    ''' <summary>
    ''' The panel after another shows the rows that panel keeps: its own OR filter and the filter before it each as one condition,
    ''' also an OR before it, unless its predicates narrow only their own panel; with a top filter or a QUALIFY before it, the customers of that panel's rows
    ''' (a NULL among them too, per group with TOP n PERCENT OVER, or a comparison's; all rows while a panel of measures alone shows its row).
    ''' </summary>
    <Theory>
    <InlineData("SELECT [Cliente], [Importe] FROM DATABASE [Ventas] WHERE [Importe] > 14",
        "SELECT [Cliente], [Ciudad] FROM DATABASE [Ventas] WHERE [Ciudad] = 'Sevilla' OR [Ciudad] = 'Lyon'", "Andrés|Sevilla,Eva|Lyon,Luis|Sevilla")>
    <InlineData("SELECT [Cliente], [Importe] FROM DATABASE [Ventas] WHERE [Cliente] LIKE 'A%' OR [Cliente] = 'Eva'",
        "SELECT [Ciudad], [Importe] FROM DATABASE [Ventas]", "Lyon|100.00,Madrid|42.00,Sevilla|27.00")>
    <InlineData("SELECT [Cliente], [Importe] FROM DATABASE [Ventas] WHERE [Cliente] LIKE 'A%' OR [Cliente] = 'Eva'",
        "SELECT [Ciudad], [Importe] FROM DATABASE [Ventas]", "Lyon|100.00,Madrid|42.00,Sevilla|87.00", PanelFilterMode.OwnerPanel)>
    <InlineData("SELECT TOP 2 [Cliente], [Importe] FROM DATABASE [Ventas] ORDER BY [Importe] DESC",
        "SELECT [Cliente], [Ciudad] FROM DATABASE [Ventas]", "Eva|Lyon,Luis|Sevilla")>
    <InlineData("SELECT TOP 2 NULLIF([Ciudad], 'Sevilla') AS [Otra] FROM DATABASE [Ventas] ORDER BY [Otra] DESC",
        "SELECT [Cliente], [Ciudad] FROM DATABASE [Ventas]", "Adela|Madrid,Alba|Madrid,Amparo|Sevilla,Ana|Madrid,Andrés|Sevilla,Luis|Sevilla")>
    <InlineData("SELECT [Importe] FROM DATABASE [Ventas] QUALIFY [Importe] > 100", "SELECT [Ciudad] FROM DATABASE [Ventas]", "Lyon,Madrid,Sevilla")>
    <InlineData("SELECT TOP 1 [Ciudad] AS [Lugar] FROM DATABASE [Ventas] ORDER BY [Ciudad] DESC NULLS LAST",
        "SELECT [Cliente], [Ciudad] FROM DATABASE [Ventas]", "Amparo|Sevilla,Andrés|Sevilla,Luis|Sevilla")>
    <InlineData("SELECT TOP 50 PERCENT OVER (PARTITION BY [Ciudad] ORDER BY [Importe] DESC) [Ciudad], [Cliente], [Importe] FROM DATABASE [Ventas]",
        "SELECT [Cliente], [Ciudad] FROM DATABASE [Ventas]", "Alba|Madrid,Ana|Madrid,Andrés|Sevilla,Eva|Lyon,Luis|Sevilla")>
    <InlineData("SELECT TOP 1 ([Ciudad] = 'Madrid') AS [EsMadrid], [Importe] FROM DATABASE [Ventas] ORDER BY [Importe] DESC",
        "SELECT [Cliente], [Ciudad] FROM DATABASE [Ventas]", "Amparo|Sevilla,Andrés|Sevilla,Eva|Lyon,Luis|Sevilla")>
    Public Sub ThePanelAfterAnotherShowsTheRowsThatPanelKeeps(first As String, second As String, expected As String,
                                                              Optional affects As PanelFilterMode = PanelFilterMode.NextPanels)
        Dim catalogFile = Catalogs.SavedCatalog()
        Dim sheet = New Dashboard(catalogFile).NewReport().Sheets.First
        sheet.NuevoPanel(first).Consulta.Predicates.Predicados.ForEach(Sub(p) p.PanelFilterMode = affects)
        Dim panel = sheet.NuevoPanel(second)
        panel.ExcuteAsync()
        catalogFile.Delete()
        Assert.Null(panel.UltimoLog.Exception)
        Assert.Equal(expected.Split(","c), panel.DataTable.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).Order)
    End Sub

    <Fact>
    Public Sub AFilterThatOrsAMeasureWithADimensionRunsInTheHaving()
        Dim cat = CatalogQueryTests.Catalog()
        Dim query As New Query(cat, "SELECT [Cliente], [Importe] FROM DATABASE [Ventas] WHERE [Cliente] IN ('Ana', 'Eva') OR [Importe] > 50")
        Dim dt = cat.ExecuteQuery(New SydadexSqlExecutionRequest(query.SydadexSql, cat.EngineContext))
        Assert.Equal({"Ana|30.00", "Eva|100.00", "Luis|60.00"}, dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).Order)
    End Sub

End Class
