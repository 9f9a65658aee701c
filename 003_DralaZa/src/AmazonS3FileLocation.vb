' Represents one object in an S3 bucket that can be read and written as a file. The bucket and key
' are held by AmazonS3LocationBase. Byte writes go straight to the bucket's Upload while a session
' entry records the upload. Text writes are wrapped in an UploadToS3Action and run by an engine
' context that carries the bucket's credentials. The constructors that take a bucket or a path set
' the read-only flag by asking the bucket for this key's permission.
Imports Amazon.S3
Imports ValmeZo
Imports Sydadex.Sql

<SDL("AMAZON S3 LOCATION")>
<DriveCredentials(GetType(IAmazonKey))>
Public Class AmazonS3FileLocation
    Inherits AmazonS3LocationBase
    Implements IFileLocation
    Implements IFileLocationFileWritable

#Region "Constructors"
    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(bucket As AmazonS3Bucket, key As String)
        MyBase.New(bucket, key)
        UpdateReadOnlyState
    End Sub

    Public Sub New(path As GenericPathString)
        ' The bucket is built from the absolute URI of the whole path, and only its Path part
        ' becomes the key. Unlike the base (bucket, key) constructor, this key keeps any leading
        ' slash.
        Bucket = New AmazonS3Bucket(path.ToString.ToAbsoluteUri)
        Me.Path = path.Path
        UpdateReadOnlyState
    End Sub
#End Region

    Public Overloads Sub WriteBytes(bytes() As Byte, permission As S3CannedACL)
        ' The size is shown in megabytes with two decimals: 3,145,728 bytes / 1024 / 1024 gives
        ' "3.00". The entry is stopped once Upload returns.
        Dim si As SessionInformationItem = SessionInformation.Add(Language.Literals.FileOfParameterMbUploadedToColonParameter.ApplyTo("{0:N2}".ApplyFormatTo(bytes.Length / 1024 / 1024), Localizator))
        Bucket.Upload(bytes, Path, permission)
        si.Stop
    End Sub

    Public Overloads Sub WriteBytes(bytes() As Byte) Implements IFileLocationFileWritable.WriteBytes
        ' Plain byte writes always use the private ACL.
        WriteBytes(bytes, UploadToS3Action.PrivateACL)
    End Sub

    Public Overloads Function ReadAllBytes() As Byte() Implements IFileReadAllBytes.ReadAllBytes
        Return Bucket.GetBytes(Path)
    End Function

    Public Sub UpdateReadOnlyState() Implements IFileLocationFileWritable.UpdateReadOnlyState
        Try
            Dim fileServer As IFileServer
            fileServer = Me.FindRegisteredServer
            Bucket.CurrentCredentials
            If Bucket IsNot Nothing Then
                ' The location is writable only when the bucket reports read-write access for this
                ' exact key. Any other access type makes it read-only.
                IsReadOnly = Not Bucket.FilePermission(Path) = AccessType.RW
            End If
        Catch ex As Exception
            ' Any exception from the server lookup, the credential access or the permission query
            ' leaves the location read-only. The backing field is set directly here.
            _IsReadOnly = True
        End Try
    End Sub
    <NoSerialize>
    Public ReadOnly Property AbsoluteUri As Uri
        Get
            ' This joins the bucket's Uri with the key, while Localizator starts from FilesUri, so
            ' the two can differ.
            Return Bucket.Uri.CombineUrl(Path)
        End Get
    End Property

    Public Sub WriteText(content As String, Optional engine As EngineContext = Nothing) Implements IFileLocationFileWritable.WriteText
        Dim bytes() As Byte
        ' Text is stored as UTF-8 with a byte-order mark.
        bytes = content.GetBytesUTF8WithBom
        Dim actualEngine As EngineContext
        actualEngine = If(engine, EngineContext.Default)
        Dim ae As UploadToS3Action
        If Not Bucket.Credentials Is Nothing Then
            ' With no engine passed, the bucket's credentials are written onto the shared
            ' EngineContext.Default. That context keeps them for later actions.
            actualEngine.AmazonKey = Bucket.Credentials
        End If
        ae = New UploadToS3Action(bytes, Path, Bucket, UploadToS3Action.PrivateACL)
        actualEngine.Execute(ae)
    End Sub

#Region "Interfaces"
    <NoSerialize>
    Public ReadOnly Property FileName() As String Implements IFileLocationFileWritable.FileName
        Get
            Return Name
        End Get
    End Property
    Public Property IsReadOnly As Boolean Implements IFileLocationFileWritable.IsReadOnly
#End Region

End Class
