Imports System.IO
Imports ValmeZo
Imports Sydadex.Sql

''' <summary>
''' Runs Squirrel --releasify on the release's NuGet package: the full and delta packages, the
''' RELEASES file and the setup program are written to the release's releasify folder, the setup
''' renamed to the release's SetupName.
''' </summary>
Public Class SquirrelReleasifyAction
    Inherits DeployAction

    Private ReadOnly Release As ReleaseProjectAction

    Public Sub New(release As ReleaseProjectAction)
        Me.Release = release
    End Sub

    Private ReadOnly Property Directory As DirectoryInfo
        Get
            Return Release.ReleasifyDirectory
        End Get
    End Property

    Public ReadOnly Property FullFile As FileInfo
        Get
            Return Directory.Combine($"{Release.NugetID}-{Release.Version.Version3}-full.nupkg")
        End Get
    End Property

    Public ReadOnly Property DeltaFile As FileInfo
        Get
            Return Directory.Combine($"{Release.NugetID}-{Release.Version.Version3}-delta.nupkg")
        End Get
    End Property

    Public ReadOnly Property ReleasesFile As FileInfo
        Get
            Return Directory.Combine("RELEASES")
        End Get
    End Property

    Public ReadOnly Property SetupFile As FileInfo
        Get
            Return Directory.Combine(Release.SetupName)
        End Get
    End Property

    Protected Overrides Sub InvokeDeploy(engine As EngineContext)
        Dim squirrel = DeployEnvironment.Squirrel
        If squirrel Is Nothing Then Throw New NullReferenceException("Squirrel")
        squirrel.VerifyExistence()
        Release.NugetPackage.VerifyExistence()
        Directory.CreateIfNotExists()
        For Each f In {FullFile, DeltaFile, SetupFile}
            f.DeleteIfExists()
        Next
        DownloadPreviousRelease(engine)

        Dim arguments As New List(Of String) From {
            "--releasify", Release.NugetPackage.FullName.EntrecomillaDoble,
            "--releaseDir", Directory.FullName.EntrecomillaDoble,
            "--no-msi"}
        Dim icon = Release.Project.ApplicationIcon
        If Not String.IsNullOrEmpty(icon) Then arguments.AddRange({"--setupIcon", Release.Project.Directory.Combine(icon).FullName.EntrecomillaDoble})
        If Not String.IsNullOrEmpty(Release.CertificateName) Then
            ' The signtool parameters travel as one quoted argument, the certificate name quoted inside it.
            Dim signParams = $"/n \""{Release.CertificateName}\"" /fd sha256 /tr {SignAction.TimestampServer} /td sha256"
            arguments.AddRange({"-n", signParams.EntrecomillaDoble})
        End If
        squirrel.Start(arguments, engine)

        FullFile.VerifyExistence()
        ReleasesFile.VerifyExistence()
        Dim setup = Directory.Combine("Setup.exe")
        setup.VerifyExistence()
        setup.MoveTo(SetupFile.FullName, True)
    End Sub

    ''' <summary>
    ''' Squirrel makes the delta package from the previous full package in the folder: the
    ''' RELEASES and last full package of the updates location are downloaded first (the first
    ''' release has none).
    ''' </summary>
    Private Sub DownloadPreviousRelease(engine As EngineContext)
        If Release.IsInitialRelease OrElse Release.InitialVersion Is Nothing Then Return
        Dim remoteReleases = Release.RemoteReleasesFile
        If Not remoteReleases.Exists Then Return
        ReleasesFile.WriteAllBytes(remoteReleases.ReadAllBytes)
        Dim previousName = $"{Release.NugetID}-{Release.InitialVersion.Version3}-full.nupkg"
        Dim previous = Release.UpdatesAmazonLocation.Combine(previousName)
        If previous.Exists Then Directory.Combine(previousName).WriteAllBytes(previous.ReadAllBytes)
    End Sub

    Public Overrides Function ShortDescription() As String
        Return $"Releasify: {FullFile.Name}"
    End Function

End Class
