Imports System.Data
Imports System.IO
Imports DralaZa
Imports Sydadex.Sql
Imports ValmeZo
Imports ValmeZo.Language

''' <summary>
''' Job actions kept in their SDL and run as a job runs them.
''' </summary>
Public Class JobFaultsTests

    <Fact>
    Public Sub AJobThatZipsAndUnzipsIsReadBackFromItsSdlAndRuns()
        Dim folder = Directory.CreateTempSubdirectory("jobzip-")
        Dim source = New FileInfo(Path.Combine(folder.FullName, "data.csv"))
        File.WriteAllText(source.FullName, "id;name" & vbLf & "1;Ana")
        Dim zip = New FileInfo(Path.Combine(folder.FullName, "out", "data.zip"))
        Dim target = New DirectoryInfo(Path.Combine(folder.FullName, "unzipped"))
        ' The zip target lies in an "out" folder not yet created, and the unzip reads the zip's
        ' output. The order of the two actions in the array is therefore the order they must run.
        Dim job As New JobAction With {.Name = "Zip", .Actions = {New ZipToAction With {.Source = source, .Target = zip},
                                                                   New UnzipToAction With {.Source = zip, .Target = target}}}

        ' The job that runs is the one parsed back from SDL, so the file paths and the action
        ' order must survive the text round trip.
        Dim back = job.SydadexSerialize().SydadexDeserialize(Of EngineAction)()
        Dim engine As New EngineContext
        engine.Execute(back)

        ' Status is read from the deserialized job, the object the engine ran, not from the one
        ' built above.
        Assert.Equal(ActionStatus.Correct, back.Status)
        ' Equal text in the unzipped data.csv shows the archive kept both the file's name and its
        ' contents.
        Assert.Equal(File.ReadAllText(source.FullName), File.ReadAllText(Path.Combine(target.FullName, "data.csv")))
        folder.Delete(True)
    End Sub

    <Fact>
    Public Sub AJobWhoseDataSourceIsATextThatIsNoneNamesTheJobsLine()
        Dim text = "JOB ACTIONS (" & vbLf & " BULK (TARGET CONNECTION 'nosuch')) NAME 'x'"
        Dim ex = Assert.Throws(Of Sydadex.Sql.SyntaxErrorException)(Function() text.SydadexDeserialize(Of EngineAction)())
        ' The outer message puts a line prefix on the inner SDL error and repeats that error in
        ' parentheses.
        Assert.Equal("SDL, line 2: nosuch is not a IDataSource (SDL: nosuch is not a IDataSource.).", ex.Message)
    End Sub

End Class

''' <summary>
''' A report's parameters over the catalog of the catalog query tests on the ODBC source.
''' </summary>
<Collection("ODBC database")>
Public Class JobFaultsReportTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub AReportRunsWithParametersKeyedWithoutTheirAtAndWithTheirNewValues()
        ' The catalog file is deleted only after the second run, since the dashboard is built from
        ' it.
        Dim catalogFile = ReportProbeTests.Catalogs.SavedCatalog()
        Dim dashboard As New Dashboard(catalogFile)
        ' Keys are written without the @ that the panel's SQL uses, so the report has to match
        ' ciudad to @ciudad and minimo to @minimo.
        dashboard.Parameters = {New Parameter With {.Key = "ciudad", .ValueSql = "'Sevilla'"}, New Parameter With {.Key = "minimo", .ValueSql = "14"}}
        dashboard.NewReport().Sheets.First.NuevoPanel("SELECT [Cliente], [Importe] FROM DATABASE [Ventas] WHERE [Ciudad] = @ciudad AND [Importe] > @minimo")
        Dim panel = dashboard.AllPanels.Single()
        ' Each row is joined with "|" and the rows are sorted, so the comparison does not depend
        ' on the order the source returns them.
        Dim rows = Function() panel.DataTable.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).Order.ToArray

        panel.ExcuteAsync()
        Assert.Null(panel.UltimoLog.Exception)
        Assert.Equal({"Andrés|15.00", "Luis|60.00"}, rows())

        ' Only the last parameter, minimo, changes to 50, on a clone handed to UpdateParameters.
        ' Of the two earlier rows only Luis's 60.00 exceeds it, so Andrés's 15.00 drops out.
        Dim changed = dashboard.Parameters.Clone()
        changed.Last.ValueSql = "50"
        dashboard.UpdateParameters(changed)
        panel.ExcuteAsync()
        catalogFile.Delete()
        Assert.Null(panel.UltimoLog.Exception)
        Assert.Equal({"Luis|60.00"}, rows())
    End Sub

End Class
