Imports System.IO
Imports ValmeZo
Imports ValmeZo.TablesInfo
Imports Sydadex.Sql

''' <summary>
''' Records the finished release in the audit.Releases table of the deploy database: name,
''' versions, dates, where it was uploaded, its package (name, size, SHA1) and setup.
''' </summary>
Public Class SquirrelUpdateDeploydatabase
    Inherits DeployAction

    ''' <summary>
    ''' Release supplies names, versions and locations. Releasify supplies only the path of the full
    ''' package, which is resolved when InvokeDeploy runs.
    ''' </summary>
    Private ReadOnly Release As ReleaseProjectAction
    Private ReadOnly Releasify As SquirrelReleasifyAction

    Public Sub New(release As ReleaseProjectAction, releasify As SquirrelReleasifyAction)
        Me.Release = release
        Me.Releasify = releasify
    End Sub

    ''' <summary>
    ''' The released file: the Squirrel full package, or the NuGet package or MSI of the other
    ''' modes.
    ''' </summary>
    Private ReadOnly Property ReleasedFile As FileInfo
        Get
            ' Refresh drops any cached file state, so Exists reflects whether the full package is
            ' on disk now.
            Dim full = Releasify.FullFile
            full.Refresh()
            ' In MSI mode without a Squirrel full package, the setup in the project build folder
            ' is recorded. Any other mode keeps the full package even when it is missing; Length
            ' and Hash are then stored as Nothing.
            If full.Exists OrElse Release.ReleaseMode <> ReleaseMode.MSI Then Return full
            Return Release.ProjectBuildDirectory.Combine(Release.SetupName)
        End Get
    End Property

    Protected Overrides Sub InvokeDeploy(engine As EngineContext)
        ' Fails before touching any file when no deploy database is set.
        If DeployDatabase Is Nothing Then Throw New NullReferenceException(NameOf(DeployDatabase))
        Dim file = ReleasedFile
        file.Refresh()
        Dim table = New AuditDatabase(DeployDatabase).Releases
        Dim insert = table.InsertBuilder
        With insert
            .AddColumn(table.Name, Release.Name)
            .AddColumn(table.Version, Release.Version.DisplayString)
            .AddColumn(table.MajorVersion, CType(Release.Version.Major, Integer?))
            .AddColumn(table.MinorVersion, CType(Release.Version.Minor, Integer?))
            .AddColumn(table.InitialVersion, Release.InitialVersion?.DisplayString)
            ' Date and EndDate each read the clock separately, so they can differ by a few ticks.
            ' StartDate comes from the release.
            .AddColumn(table.Date, CType(Date.Now, Date?))
            .AddColumn(table.StartDate, CType(Release.StartTime, Date?))
            .AddColumn(table.EndDate, CType(Date.Now, Date?))
            .AddColumn(table.ExpirationDate, CType(Release.UpdateInfo?.VersionExpirationDate, Date?))
            .AddColumn(table.ComputerName, Device.ComputerName)
            .AddColumn(table.AmazonDirectory, Release.UpdatesUri?.ToString)
            .AddColumn(table.ReleaseMode, Release.ReleaseMode.ToString)
            .AddColumn(table.FileName, file.Name)
            .AddColumn(table.Length, If(file.Exists, CType(CInt(file.Length), Integer?), Nothing))
            .AddColumn(table.Uri, Release.UpdatesUri?.CombineUrl(file.Name)?.ToString)
            ' Reuses the RELEASES line builder and keeps its first space-separated field, the
            ' upper-case SHA1. For a line "HASH app-full.nupkg 1048576", this keeps "HASH".
            .AddColumn(table.Hash, If(file.Exists, SquirrelUploadReleasesAction.ReleasesEntry(file, file.Name).Split(" "c).First, Nothing))
            .AddColumn(table.SetupName, Release.SetupName)
            .AddColumn(table.SetupUri, Release.InvariantSetupUri?.ToString)
            .AddColumn(table.IsInitialRelease, CType(Release.IsInitialRelease, Boolean?))
            .AddColumn(table.Architecture32, CType(Release.Architecture32, Boolean?))
            .AddColumn(table.ImmediateUpdate, CType(Release.ImmediateUpdate, Boolean?))
            .AddColumn(table.MachineWideMsi, CType(Release.MachineWideMsi, Boolean?))
            .AddColumn(table.IsTesting, CType(CurrentDomain.IsTesting, Boolean?))
            ' Every row inserted here starts with EmergencyStop false.
            .AddColumn(table.EmergencyStop, False)
        End With
        ' The whole row goes in one insert. If it throws, the log line below is not written.
        insert.ExecuteNonQuery(DeployDatabase)
        Logger.WriteLine($"audit.Releases: {Release.EventName}")
    End Sub

    Public Overrides Function ShortDescription() As String
        Return $"Audit: {Release.EventName}"
    End Function

End Class
