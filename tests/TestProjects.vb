Imports System.IO
Imports Sydadex.Etl

''' <summary>
''' The folders and ETL projects a test class makes, opened from disk as the program opens them.
''' Each open project watches its file: the watchers and the folders go when the class is disposed.
''' </summary>
Public Class TestProjects
    Implements IDisposable

    Private ReadOnly Folders As New List(Of DirectoryInfo)
    Private ReadOnly Opened As New List(Of Proyecto)

    Public Function NewFolder() As DirectoryInfo
        Dim dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "etl-" & Guid.NewGuid().ToString("N")))
        Folders.Add(dir)
        Return dir
    End Function

    ''' <summary>The project of the folder, opened as the program opens it.</summary>
    Public Function Open(dir As DirectoryInfo) As Proyecto
        Dim p = Proyecto.Read(dir)
        Opened.Add(p)
        Return p
    End Function

    ''' <summary>The default project, created in a new folder (with some files more) and opened from it.</summary>
    Public Function DefaultProject(Optional extraFiles As Dictionary(Of String, String) = Nothing) As Proyecto
        Dim dir = NewFolder()
        Proyecto.CreateProject(dir, Nothing, copyDemoProject:=True)
        For Each f In If(extraFiles, New Dictionary(Of String, String))
            Dim target = Path.Combine(dir.FullName, f.Key)
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            File.WriteAllText(target, f.Value)
        Next
        Return Open(dir)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In Opened
            p.ClearResources()
            p.FileWatcher.Dispose()
        Next
        For Each folder In Folders
            Try
                folder.Delete(True)
            Catch ex As IOException
            End Try
        Next
    End Sub

End Class
