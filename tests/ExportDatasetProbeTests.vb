Imports System.IO
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' EXPORT DATASET, BULK DATASET and the jobs holding them, as users run them on the database of the ODBC tests.
''' </summary>
<Collection("ODBC database")>
Public Class ExportDatasetProbeTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub TheTablesOfAWholeDatabaseLeaveOutTheSystemSchemas()
        ' With no argument, the tables of the whole database are listed.
        Dim tables = Source().GetTablesInfo()
        Assert.Contains(tables, Function(t) t.FullTableName = "[odbc_jobs].[clientes]")
        ' PostgreSQL's system schemas, information_schema and pg_catalog, are left out.
        Assert.DoesNotContain(tables, Function(t) t.SchemaName = "information_schema" OrElse t.SchemaName = "pg_catalog")
    End Sub

    <Fact>
    Public Sub AChartOfAJobIsReadBackFromItsSdlAndRuns()
        ' The CHART text parses to one instruction, which is cast to ChartStatement for the
        ' action.
        Dim chart = New ChartAction(DirectCast(
            "CHART HEADER (TITLE 'Ciudades') SELECT ciudad, count(*) AS n FROM odbc_jobs.clientes GROUP BY ciudad".ToInstructions().Single(), ChartStatement))
        ' The job is serialized and read back, so the run uses the copy read from text.
        Dim job = New JobAction With {.Name = "Chart", .Actions = {chart}}.SydadexSerialize().SydadexDeserialize(Of EngineAction)()
        Engine().Execute(job)
        ' The chart found in the read-back job keeps its title and fills Data with the query's
        ' rows when run.
        Dim read = DirectCast(DirectCast(job, JobAction).Actions.Single, ChartAction)
        Assert.Equal("Ciudades", read.Chart.Header.Title)
        Assert.Equal(3, read.Chart.Data.Count)
    End Sub

    <Fact>
    Public Sub AChartWithTwoXAxesTakesTheSecondAsItsSecondaryXAxis()
        Dim chart = New ChartAction(DirectCast(
            "CHART X AXIS (NAME 'Ciudad') X AXIS (NAME 'Otra') SELECT ciudad, count(*) AS n FROM odbc_jobs.clientes GROUP BY ciudad".ToInstructions().Single(), ChartStatement))
        ' The first X AXIS becomes the main axis and the second the secondary one.
        Assert.Equal("Ciudad", chart.XAxis.Name)
        Assert.Equal("Otra", chart.XSecondaryAxis.Name)
    End Sub

    <Fact>
    Public Sub AChartWithoutArgumentNorDimensionsRuns()
        Dim chart = New ChartAction(DirectCast("CHART SELECT count(*) AS n FROM odbc_jobs.clientes".ToInstructions().Single(), ChartStatement))
        Engine().Execute(chart)
        Assert.Equal(ActionStatus.Correct, chart.Status)
        ' Convert.ToInt64 accepts whichever integer type comes back for count(*) in the single
        ' row.
        Assert.Equal(3L, Convert.ToInt64(chart.Chart.Data.Single()("n")))
    End Sub

    <Fact>
    Public Sub AnExportJobWhoseCatalogFileIsMissingStopsWithCatalogNotFound()
        ' The query names its catalog by guid, and the only catalog file listed does not exist.
        Dim query As New ExportQuery With {.Name = "Madrid", .CatalogGuid = "ventas-guid",
            .Query = New Query(CatalogQueryTests.Catalog(), "SELECT [Cliente] FROM DATABASE [Ventas]")}
        Dim job As New ExportJobAction With {.OutputDirectory = Directory.CreateTempSubdirectory("export-job"), .Source = New ExportSource With {
            .Catalogs = New List(Of FileInfo) From {New FileInfo(Path.Combine(Path.GetTempPath(), "no-such.catalog"))},
            .Items = New List(Of IExportQueryBase) From {query}}}
        ' The job is serialized and read back, so the failure comes from the read copy.
        Dim read = New JobAction With {.Name = "Export", .Actions = {job}}.SydadexSerialize().SydadexDeserialize(Of EngineAction)()
        ' On a bare EngineContext, the catalog that cannot be found surfaces as
        ' CatalogNotFoundException with the guid in its message.
        Dim ex = Assert.Throws(Of CatalogNotFoundException)(Sub() Call New EngineContext().Execute(read))
        Assert.Contains("ventas-guid", ex.Message)
    End Sub

End Class
