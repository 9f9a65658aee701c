' Deploy step that copies one file to a target path, replacing any file already there. The
' directory constructor keeps the source file's name, so copying App.exe into a directory D
' targets D\App.exe.
Imports System.IO
Imports ValmeZo
Imports Crono.Sql

Public Class CopyAction
    Inherits DeployAction

    Public Property Source As FileInfo

    Public Property TargetFile As FileInfo

    Public Sub New(source As FileInfo, target As DirectoryInfo)
        Me.Source = source
        Me.TargetFile = target.Combine(source.Name)
    End Sub

    Public Sub New(source As FileInfo, targetFile As FileInfo)
        Me.Source = source
        Me.TargetFile = targetFile
    End Sub

    Protected Overrides Sub InvokeDeploy(engine As Common.EngineContext)
        TargetFile.DeleteIfExists
        Source.CopyToFile(TargetFile)

        ' The existence check after the copy turns a copy that produced no file into a
        ' FileNotFoundException naming the target.
        If Not TargetFile.ExistsNow Then Throw New FileNotFoundException(TargetFile.FullName)
    End Sub

    Public Overrides Function ShortDescription() As String
        Return $"CopyTo: {TargetFile.Directory.ToString}"
    End Function

End Class
