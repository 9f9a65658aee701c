Imports ValmeZo
Imports Sydadex.Sql
Imports Sydadex.Etl

''' <summary>
''' A project file run from the editor (a script, or a job's SDL from the job editor or the explorer), as the editor
''' builds the run: the file's text in a code action run by the engine of the project's active environment (PostgreSQL
''' through ODBC), with that environment's variables.
''' </summary>
<Collection("ODBC database")>
Public Class EditorRunTests
    Inherits OdbcDatabaseTests
    Implements IDisposable

    Private ReadOnly Projects As New TestProjects

    <Theory>
    <InlineData("CREATE TABLE $(Schema).t (id int);", "Load.sql")>
    <InlineData("JOB (EXECUTE SQL (CODE ('CREATE TABLE $(Schema).t (id int)'))) NAME 'Load'", "Load.job")>
    Public Sub AProjectFileRunFromTheEditorUsesTheActiveEnvironmentsVariables(code As String, fileName As String)
        Scalar("DROP SCHEMA IF EXISTS editor_run CASCADE; CREATE SCHEMA editor_run; SELECT 1")
        Dim p = Projects.DefaultProject()
        p.EntornoActivo = p.Entornos.NuevoEntorno(New Entorno With {.Name = "pg", .Datasource = Source(),
            .Variables = New List(Of Replacement) From {New Replacement("$(Schema)", "editor_run")}})
        Dim engine = p.CreateEngineContext()
        Dim run As New ExecuteTelviZoCodeAction(code, fileName, p.StrategiesFile) With {.Replacements = p.EntornoActivo.Variables}
        engine.Execute(run)
        Assert.Equal(ActionStatus.Correct, run.Status)
        Assert.Equal(1L, CLng(Scalar("SELECT count(*) FROM information_schema.tables WHERE table_schema = 'editor_run' AND table_name = 't'")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Projects.Dispose()
    End Sub

End Class
