Imports System.IO
Imports DralaZa
Imports Sydadex.Sql
Imports ValmeZo
Imports ValmeZo.Language

''' <summary>
''' Job files run from another folder, on the database of the ODBC tests: a script's CSV statement
''' writes in the job's folder, and a bulk ODBC load counts a SELECT that ends in a semicolon.
''' </summary>
<Collection("ODBC database")>
Public Class JobsFolderTests
    Inherits OdbcDatabaseTests

    ''' <summary>Runs the text as a job file of the folder, from the tests' current folder.</summary>
    Private Shared Function RunJobFile(folder As DirectoryInfo, text As String) As ExecuteTelviZoCodeAction
        File.WriteAllText(Path.Combine(folder.FullName, "Job.sql"), text)
        Dim run As New ExecuteTelviZoCodeAction(New FileInfo(Path.Combine(folder.FullName, "Job.sql")), Nothing)
        Engine().Execute(run)
        Return run
    End Function

    <Fact>
    Public Sub TheCsvStatementOfAJobWritesInTheJobsFolder()
        Dim folder = Directory.CreateTempSubdirectory("csv-statement")
        RunJobFile(folder, "CSV 'cities.csv' SELECT ciudad FROM odbc_jobs.clientes ORDER BY id;")
        Assert.Contains("Sevilla", File.ReadAllText(Path.Combine(folder.FullName, "cities.csv")))
        folder.Delete(True)
    End Sub

    <Fact>
    Public Sub BulkOdbcCountsASelectEndingInASemicolon()
        Dim query = "SELECT id, nombre FROM odbc_jobs.clientes WHERE id > 100; "
        Dim folder = Directory.CreateTempSubdirectory("bulk-job")
        Dim run = RunJobFile(folder, $"BULK ODBC CONNECTION STRING '{ConnectionString}' TARGET SCHEMA 'odbc_bulk' SKIP EMPTY TABLES TRUE TABLES ('{query}')")
        folder.Delete(True)
        Assert.Contains(run.AllLogMessages, Function(m) m.Text = String.Format(Literals.TheTableParameterBetweenQuotesNotHaveRecordsBulkIsOmited, query))
    End Sub

End Class

''' <summary>A git action on a folder outside any repository tells the user so.</summary>
Public Class GitOutsideARepositoryTests

    <Fact>
    Public Sub GitActionsOutsideARepositorySayItIsNotAGitRepository()
        Dim folder = Directory.CreateTempSubdirectory("no-git")
        Assert.Null(folder.GitDirectory) ' the temporary folder is in no repository
        Dim message = String.Format(Literals.NotAGitRepositoryColonParameter, folder.FullName)
        Assert.Equal(message, Assert.Throws(Of SydadexException)(Sub() folder.ApplyAndPushGitTag("v1.0.0", New GitHubToken)).Message)
        Assert.Equal(message, Assert.Throws(Of SydadexException)(Sub() Call New EngineContext().Execute(New NpmCommitAction(folder))).Message)
        folder.Delete(True)
    End Sub

End Class
