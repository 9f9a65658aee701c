Imports System.IO
Imports ValmeZo
Imports Sydadex.Sql

''' <summary>
''' The ETL program's jobs as its user runs them, on a project made from the default template.
''' </summary>
Public Class EtlJobsProbeTests
    Implements IDisposable

    Private ReadOnly Projects As New TestProjects

    Public Sub Dispose() Implements IDisposable.Dispose
        Projects.Dispose()
    End Sub

    <Fact>
    Public Sub JobRunFromItsFileTakesRelativePathsFromTheJobsFolder()
        Dim p = Projects.DefaultProject(New Dictionary(Of String, String) From {
            {"Jobs/Main.job", "JOB (EXECUTE JOB (FILE 'Load.job')) NAME 'Main'"}})
        ' The "Execute this job" command of the job's node, on a source no driver opens: the run
        ' stops at the first statement it sends, which it records.
        Dim run As New ExecuteTelviZoCodeAction(p.JobsDirectory.Combine("Main.job"), Nothing)
        Dim context = p.EngineContext
        context.Connection = New DatasourceGeneric With {.ConnectionString = "Driver={No such driver}"}
        Assert.ThrowsAny(Of Exception)(Sub() context.Execute(run))
        Assert.Equal("EXECUTE dwh.Load", Assert.Single(run.AllSydadexSqlRequests).SQL)
    End Sub

End Class
