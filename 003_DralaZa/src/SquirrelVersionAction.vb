Imports ValmeZo
Imports Sydadex.Sql

''' <summary>
''' Writes a version into the released project and every project it references (their project
''' files or AssemblyInfo), before building; the release writes 0.0.0.0 back after the build.
''' </summary>
Public Class SquirrelVersionAction
    Inherits DeployAction

    Private ReadOnly Release As ReleaseProjectAction
    Public ReadOnly Property Version As Version

    Public Sub New(release As ReleaseProjectAction, version As Version)
        Me.Release = release
        Me.Version = version
    End Sub

    Protected Overrides Sub InvokeDeploy(engine As EngineContext)
        For Each project In Release.AllProjects
            project.SetVersion(Version)
            Logger.WriteLine($"{project.File.Name}: {Version.DisplayString}")
        Next
    End Sub

    Public Overrides Function ShortDescription() As String
        Return $"Version: {Version.DisplayString}"
    End Function

End Class
