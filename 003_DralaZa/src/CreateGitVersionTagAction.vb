' Deploy step that applies a tag to the Git repository in a directory and pushes it, using the
' engine's GitHub token. The Version constructor builds the tag name from "v" followed by the
' version's DisplayString. The tag name is logged once the push returns.
Imports System.IO
Imports ValmeZo
Imports Crono.Sql

Public Class CreateGitVersionTagAction
    Inherits DeployAction
    Public Const RemoteName As String = "origin"
    Private ReadOnly GitDirectory As DirectoryInfo

    Private ReadOnly TagName As String

    Public Sub New(dir As DirectoryInfo, version As Version)
        Me.New(dir, "v" & version.DisplayString)
    End Sub

    Public Sub New(dir As DirectoryInfo, tagName As String)
        Me.GitDirectory = dir
        Me.TagName = tagName
    End Sub

    Protected Overrides Sub InvokeDeploy(engine As Common.EngineContext)
        Me.GitDirectory.ApplyAndPushGitTag(Me.TagName, engine.GitHubToken)

        Logger.WriteLine(Me.ShortDescription)
    End Sub

    ''' <summary>
    ''' The action counts as fake exactly when CurrentDomain.IsTesting is true.
    ''' </summary>
    Public Overrides Function IsFake() As Boolean

        Return CurrentDomain.IsTesting
    End Function

    Public Overrides Function ShortDescription() As String

        Return $"Push tag: {Me.TagName}"
    End Function
End Class
