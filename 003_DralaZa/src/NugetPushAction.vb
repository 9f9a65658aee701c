Imports System.IO
Imports ValmeZo
Imports Sydadex.Sql

''' <summary>
''' Publishes a NuGet package to a feed with nuget push (the API key comes from the deploy
''' environment's NuGet.Config when one is set).
''' </summary>
Public Class NugetPushAction
    Inherits DeployAction

    Public ReadOnly Property Package As FileInfo
    Public ReadOnly Property Feed As String

    Public Sub New(package As FileInfo, feed As String)
        Me.Package = package
        Me.Feed = feed
    End Sub

    Protected Overrides Sub InvokeDeploy(engine As EngineContext)
        If String.IsNullOrEmpty(Feed) Then Throw New NullReferenceException(NameOf(Feed))
        Dim nuget = DeployEnvironment.Nuget
        If nuget Is Nothing Then Throw New NullReferenceException(Language.Literals.TheNugetDotExeLocationHasNotBeenSpecified)
        nuget.VerifyExistence()
        Package.VerifyExistence()
        Dim arguments As New List(Of String) From {"push", Package.FullName.EntrecomillaDoble, "-Source", Feed.EntrecomillaDoble, "-NonInteractive"}
        Dim config = DeployEnvironment.NugetConfig
        If config IsNot Nothing Then arguments.AddRange({"-ConfigFile", config.FullName.EntrecomillaDoble})
        nuget.Start(arguments, engine)
    End Sub

    Public Overrides Function ShortDescription() As String
        Return $"NuGet push: {Package.Name}"
    End Function

End Class
