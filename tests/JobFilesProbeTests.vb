Imports System.IO
Imports Sydadex.Sql
Imports ValmeZo
Imports ValmeZo.Language

''' <summary>
''' Job files run from another folder, on the database of the ODBC tests: a script's RUN statement reads the job
''' file named relative to the script, EXECUTE FILE runs a script's CSV and ACTION statements as a script does, and
''' a CSV statement without its file or its query says what it lacks.
''' </summary>
<Collection("ODBC database")>
Public Class JobFilesProbeTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub ARunStatementReadsTheJobFileNamedRelativeToTheScript()
        Dim folder = Directory.CreateTempSubdirectory("run-statement")
        Directory.CreateDirectory(Path.Combine(folder.FullName, "sub"))
        File.WriteAllText(Path.Combine(folder.FullName, "sub", "inner.job"), "SHELL COMMAND (EXECUTABLE '/bin/echo' ARGUMENTS ('from the inner job'))")
        File.WriteAllText(Path.Combine(folder.FullName, "Job.sql"), "RUN sub/inner.job")
        Dim eng = Engine()
        eng.Execute(New ExecuteTelviZoCodeAction(New FileInfo(Path.Combine(folder.FullName, "Job.sql"))))
        folder.Delete(True)
        Assert.Contains("from the inner job", eng.Log)
    End Sub

    <Fact>
    Public Sub ExecuteFileRunsTheCsvAndActionStatementsOfAScript()
        Dim folder = Directory.CreateTempSubdirectory("execute-file")
        File.WriteAllText(Path.Combine(folder.FullName, "Export.sql"), "ACTION EXECUTE SQL (CODE ('SELECT 1'));" & vbLf &
                          "CSV 'cities.csv' SELECT ciudad FROM odbc_jobs.clientes ORDER BY id;")
        Dim action As New ExecuteFileAction With {.Name = New FileInfo(Path.Combine(folder.FullName, "Export.sql"))}
        Engine().Execute(action)
        Dim csv = File.ReadAllText(Path.Combine(folder.FullName, "cities.csv"))
        folder.Delete(True)
        Assert.Equal(ActionStatus.Correct, action.Status)
        Assert.Contains("Sevilla", csv)
    End Sub

    <Theory>
    <InlineData("CSV SELECT ciudad FROM odbc_jobs.clientes;", "TheDestinationFileOutputMustBeDefined")>
    <InlineData("CSV 'cities.csv';", "NullQueryParameterExceptionMessage")>
    Public Sub ACsvStatementWithoutItsFileOrQuerySaysWhatItLacks(job As String, message As String)
        Dim folder = Directory.CreateTempSubdirectory("csv-missing")
        File.WriteAllText(Path.Combine(folder.FullName, "Job.sql"), job)
        Dim run As New ExecuteTelviZoCodeAction(New FileInfo(Path.Combine(folder.FullName, "Job.sql")))
        Dim ex = Record.Exception(Sub() Engine().Execute(run))
        folder.Delete(True)
        Assert.IsType(Of SydadexException)(ex)
        Assert.Equal(Literals.ResourceManager.GetString(message), ex.Message)
    End Sub

End Class
