Imports System.IO
Imports ValmeZo
Imports Sydadex.Sql

''' <summary>
''' Adds a released package (or MSI) to the RELEASES file of the release's updates location, in
''' Squirrel's form "SHA1 name size" (an entry of the same name is replaced), and uploads it
''' public-read. The release's UpdateInfo gets the size and, for an MSI, its download address.
''' </summary>
Public Class SquirrelUploadReleasesAction
    Inherits DeployAction

    Private ReadOnly Release As ReleaseProjectAction
    Public ReadOnly Property File As FileInfo
    ''' <summary>
    ''' The name the file has in the updates location (its own name when not given).
    ''' </summary>
    Public ReadOnly Property ReleaseFileName As String

    Public Sub New(release As ReleaseProjectAction, file As FileInfo)
        Me.New(release, file, file.Name)
    End Sub

    Public Sub New(release As ReleaseProjectAction, file As FileInfo, releaseFileName As String)
        Me.Release = release
        Me.File = file
        Me.ReleaseFileName = releaseFileName
    End Sub

    Protected Overrides Sub InvokeDeploy(engine As EngineContext)
        File.Refresh()
        File.VerifyExistence()
        Dim remote = DirectCast(Release.RemoteReleasesFile, AmazonS3FileLocation)
        Dim lines As New List(Of String)
        If remote.Exists Then
            lines.AddRange(remote.ReadAllBytes.GetString.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries))
        End If
        lines.RemoveAll(Function(l) l.Split(" "c).ElementAtOrDefault(1) = ReleaseFileName)
        lines.Add(ReleasesEntry(File, ReleaseFileName))
        remote.WriteBytes(System.Text.Encoding.UTF8.GetBytes(String.Join(vbLf, lines)), UploadToS3Action.PublicReadACL)

        If Release.UpdateInfo IsNot Nothing Then
            Release.UpdateInfo.SizeInMb = CInt(Math.Ceiling(File.Length / 1024 / 1024))
            If Release.ReleaseMode = ReleaseMode.MSI Then Release.UpdateInfo.MsiDownloadUri = Release.UpdatesUri.CombineUrl(ReleaseFileName)
        End If
        Logger.WriteLine($"RELEASES: {ReleaseFileName}")
    End Sub

    ''' <summary>
    ''' The RELEASES line of a file: its SHA1 (upper-case hex), the name and the size in bytes.
    ''' </summary>
    Public Shared Function ReleasesEntry(file As FileInfo, name As String) As String
        Using stream = file.OpenRead
            Dim hash = Convert.ToHexString(Security.Cryptography.SHA1.HashData(stream))
            Return $"{hash} {name} {file.Length}"
        End Using
    End Function

    Public Overrides Function ShortDescription() As String
        Return $"RELEASES: {ReleaseFileName}"
    End Function

End Class
