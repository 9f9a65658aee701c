Imports System.Data
Imports System.IO
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' A report (dashboard file, .rep) with a data panel over a catalog query and a user item, saved as the report
''' designer saves it and opened again through its report definition; the load of a cube's table, and a FILTER
''' around a TABLE of catalog columns, over the same catalog; the shared flag that lets dashboards execute at
''' initialization, back once every open has ended.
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
        dashboard.AddUserBusinessItem(New UserBusinessItem With {.Name = "Doble", .Definition = "[Importe] * 2".ToExpression(dashboard.Catalogo)})
        dashboard.NewReport().Sheets.First.NuevoPanel("SELECT [Ciudad], [Importe], [Doble] FROM DATABASE [Ventas] WHERE [Pais] = 'Francia'")
        Dim file As New FileInfo(Path.ChangeExtension(catalogFile.FullName, ".rep"))
        Assert.True(dashboard.SaveAs(file.ToFileLocation))
        Dim text = IO.File.ReadAllText(file.FullName)
        Dim panel = New ReportDefinition(file.ToFileLocation).ReadDocument().AllPanels.Single()
        panel.ExcuteAsync()
        file.Delete()
        catalogFile.Delete()
        ' The user item is written without a copy of the catalog (and its connection).
        Assert.DoesNotContain("CONNECTION STRING", text)
        Assert.Equal({"Lyon|100.00|200.00"}, panel.DataTable.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
    End Sub

    <Fact>
    Public Sub ACubeTableIsMadeFromTheRowsOfItsQueryReadThroughTheSourceCatalog()
        Dim catalogFile = Catalogs.SavedCatalog()
        Dim cube As New Cube With {.SourceCatalogLocation = catalogFile.ToFileLocation}
        Dim items = cube.SourceCatalog.AllBusinessItems.ToDictionary(Function(b) b.Name)
        cube.CubeItems.AddRange({New CubeItem(items("Ciudad")), New CubeItem(items("Cantidad"))})
        Dim load As New CreateCubeDataBaseTableAction(cube, cube.AtomicQueries.Single)
        ' The rows go on by SqlBulkCopy, to the SQL Server of the cube: here the CREATE TABLE is sent.
        Assert.ThrowsAny(Of Exception)(Sub() Engine().Execute(load))
        catalogFile.Delete()
        Assert.Matches("CREATE TABLE ""Ventas_\w+"".""Q1"" \(\s*""Ciudad"" nvarchar\(50\)[^,]*,\s*""Cantidad"" bigint NULL\s*\)", load.SQL)
    End Sub

    <Fact>
    Public Sub AFilterAroundATableOfCatalogColumnsShowsTheRowsOfItsCondition()
        Dim catalogFile = Catalogs.SavedCatalog()
        Dim site = Directory.CreateTempSubdirectory("sydadex-filter")
        IO.File.WriteAllText(Path.Combine(site.FullName, "directory.config"), $"---{vbLf}IsWebDirectory=TRUE{vbLf}CatalogFile='{catalogFile.FullName}'{vbLf}---{vbLf}")
        IO.File.WriteAllText(Path.Combine(site.FullName, "sevilla.cxml"), "<div><FILTER Expression=""[Ciudad] = 'Sevilla'""><TABLE>" &
            "<TABLE_COLUMN Expression=""[Cliente]"" OrderByPosition=""1""/><TABLE_COLUMN Expression=""[Importe]""/></TABLE></FILTER></div>")
        Dim page = New SiteRouter(site).GetResponse(New ServerRequest(New Uri("http://127.0.0.1/sevilla.html"), New AuthenticatedUser))
        Dim rows = XElement.Parse(page.Content.ReadAsStringAsync.Result).Descendants("tr").Skip(1).Select(Function(tr) String.Join("|", tr.Elements("td").Select(Function(td) td.Value))).ToList
        site.Delete(True)
        catalogFile.Delete()
        Assert.Equal({"Amparo|12.00", "Andrés|15.00", "Luis|60.00"}, rows)
    End Sub

    <Fact>
    Public Async Function DashboardsExecuteAtInitializationAgainOnceEveryOpenHasEndedEvenAFailedOne() As Task
        Dim missing As New ReportDefinition(New FileInfo(Path.Combine(Path.GetTempPath(), $"{Guid.NewGuid():N}.rep")).ToFileLocation)
        Await Assert.ThrowsAnyAsync(Of Exception)(Function() Dashboard.AbrirAsync(missing, Threading.CancellationToken.None))
        Assert.True(Dashboard.EjecutarAlInicializar)
        ' A report read from a pipe stays open until the pipe is written, while another open fails.
        Dim pipe = Path.Combine(Path.GetTempPath(), $"{Guid.NewGuid():N}.rep")
        Process.Start("mkfifo", pipe).WaitForExit()
        Dim slow = Dashboard.AbrirAsync(New ReportDefinition(New FileInfo(pipe).ToFileLocation), Threading.CancellationToken.None)
        Await Assert.ThrowsAnyAsync(Of Exception)(Function() Dashboard.AbrirAsync(missing, Threading.CancellationToken.None))
        Assert.False(Dashboard.EjecutarAlInicializar)
        IO.File.WriteAllText(pipe, "not a report")
        Await Assert.ThrowsAnyAsync(Of Exception)(Function() slow)
        IO.File.Delete(pipe)
        Assert.True(Dashboard.EjecutarAlInicializar)
    End Function

End Class
