Imports Sydadex.Etl

''' <summary>
''' The project's files watched as the program watches them (outside tests): the switch that turns
''' the watchers on is process-wide, so these run alone, after the other tests.
''' </summary>
<CollectionDefinition(WatchedProjectTests.Watchers, DisableParallelization:=True)>
Public Class WatchedProjectCollection
End Class

<Collection(WatchedProjectTests.Watchers)>
Public Class WatchedProjectTests
    Implements IDisposable

    Public Const Watchers As String = "Watched project files"
    Private ReadOnly Projects As New TestProjects

    Public Sub Dispose() Implements IDisposable.Dispose
        Projects.Dispose()
    End Sub

    ''' <summary>
    ''' A change to the project's files (as when a file is saved in the editor) saves the project
    ''' file once: that save is not reported again by the project file's own watcher.
    ''' </summary>
    <Fact>
    Public Sub AChangeToTheFilesSavesTheProjectOnce()
        Dim watching = GetType(SydadexFile).GetField("TestActiveWatcher", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        watching.SetValue(Nothing, True)
        Try
            Dim p = Projects.DefaultProject()
            Dim raised = 0
            AddHandler p.ProjectFilesChanged, Sub() Threading.Interlocked.Increment(raised)
            Threading.Thread.Sleep(500)
            Dim before = raised
            p.RaiseProjectFilesChanged()
            Threading.Thread.Sleep(1000)
            Assert.Equal(before + 1, raised)
        Finally
            watching.SetValue(Nothing, False)
        End Try
    End Sub

End Class
