' Represents a single file path within a GitHub repository branch and hands reading, writing,
' deleting and sha lookup to the GitHubDrive held by the base class. The sha of the file is cached
' on the instance and refreshed by the drive after each write.
Imports ValmeZo
Imports Sydadex.Sql

<SDL("GITHUB LOCATION")>
<MarkAttribute(CustomProtocols.GitHub)>
Public Class GitHubFileLocation
    Inherits GitHubLocationBase
    Implements Common.IFileLocation, IFileLocationFileWritable

    Sub New()
    End Sub

    Sub New(path As String)
        Me.New(New Sql.GenericPathString(path))
    End Sub

    Sub New(path As Sql.GenericPathString)
        MyBase.New(New GitHubDrive(path), path.Path)
    End Sub

    ''' <summary>
    ''' The drive comes from converting the URL into a drive, which must yield a GitHubDrive for the
    ''' cast to succeed.
    ''' </summary>
    Sub New(driveUrl As String, path As String)
        MyBase.New(CType(driveUrl.ToUri.ToDrive, GitHubDrive), path)
    End Sub

    Sub New(git As GitHubDrive, path As String)
        MyBase.New(git, path)
    End Sub

    ReadOnly Property FileName As String Implements Common.IFileLocation.FileName
        Get
            Return Me.[GetName]()
        End Get
    End Property

    Public Sub WriteBytes(bytes() As Byte) Implements Common.IFileLocationFileWritable.WriteBytes
        Me.GitHub.WriteBytes(Me, bytes)
    End Sub

    Public Sub WriteText(content As String, Optional engine As EngineContext = Nothing) Implements Common.IFileLocationFileWritable.WriteText
        Me.GitHub.WriteText(Me, content)
    End Sub

    Public Property IsReadOnly As Boolean Implements IFileLocationFileWritable.IsReadOnly

    Public Sub UpdateReadOnlyState() Implements IFileLocationFileWritable.UpdateReadOnlyState
        ' A file whose sha cannot be found, such as one not yet created, is marked read-only.
        Me.IsReadOnly = Me.GitHub.GetLocationSha(Me).IsNullOrEmpty()
    End Sub

    Dim _Sha As String

    ''' <summary>
    ''' Lazily fetches the sha from the drive when empty and caches it; a failed lookup leaves it
    ''' Nothing, so the next read tries again.
    ''' </summary>
    Shadows Property Sha As String
        Get
            If _Sha.IsNullOrEmpty() Then
                _Sha = Sql.CoreModule.Try(Function() GitHub.GetLocationSha(Me), Nothing)
            End If
            Return _Sha
        End Get
        Set(value As String)
            _Sha = value
        End Set
    End Property

    Public Shadows Function ReadAllBytes() As Byte() Implements IFileLocationReadable.ReadAllBytes
        Return GitHub.ReadAllBytes(Me)
    End Function

    Public Overrides Sub Delete()
        GitHub.DeleteFile(Me)
    End Sub
End Class
