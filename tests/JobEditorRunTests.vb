Imports ValmeZo
Imports Sydadex.Sql
Imports Sydadex.Etl

''' <summary>
''' A project's job run from the job editor or the explorer, as they build the run: the job's SDL in a code action
''' with the active environment's variables, run by the engine of that environment (PostgreSQL through ODBC).
''' </summary>
<Collection("ODBC database")>
Public Class JobEditorRunTests
    Inherits OdbcDatabaseTests
    Implements IDisposable

    Private ReadOnly Projects As New TestProjects

    <Fact>
    Public Sub AJobsSdlRunFromTheProjectUsesTheActiveEnvironmentsVariables()
        Scalar("DROP SCHEMA IF EXISTS job_run CASCADE; CREATE SCHEMA job_run; SELECT 1")
        Dim p = Projects.DefaultProject()
        p.EntornoActivo = p.Entornos.NuevoEntorno(New Entorno With {.Name = "pg", .Datasource = Source(),
            .Variables = New List(Of Replacement) From {New Replacement("$(Schema)", "job_run")}})
        Dim run As New ExecuteTelviZoCodeAction("JOB (EXECUTE SQL (CODE ('CREATE TABLE $(Schema).t (id int)'))) NAME 'Load'", "Load.job",
            p.StrategiesFile) With {.Replacements = p.EntornoActivo.Variables}
        p.CreateEngineContext().Execute(run)
        Assert.Equal(ActionStatus.Correct, run.Status)
        Assert.Equal(1L, CLng(Scalar("SELECT count(*) FROM information_schema.tables WHERE table_schema = 'job_run' AND table_name = 't'")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Projects.Dispose()
    End Sub

End Class
