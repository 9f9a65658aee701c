' Uploads to S3 through three cooperating actions. UploadToS3Action sends one object from either a
' local file or a byte array with a chosen ACL. UploadFileToS3Action wraps it, turning a
' PathString into a web-slash key and a Boolean into an ACL. UploadDirectoryToS3Action yields one
' UploadFileToS3Action for each file under a directory, keyed by the relative path and optionally
' prefixed by the bucket path. It checks its inputs, then runs its sub-actions and logs before and
' after. Every upload goes through the engine's S3 client for the given bucket, with
' reduced-redundancy storage.
Imports System.IO
Imports Amazon.S3
Imports Amazon.S3.Model
Imports ValmeZo
Imports Sydadex.Sql

Public Class UploadToS3Action
    Inherits EngineAction

    Private _Bucket As AmazonS3Bucket
    Public Property Bucket As AmazonS3Bucket
        Get
            Return _Bucket
        End Get
        Set(value As AmazonS3Bucket)
            _Bucket = value
        End Set
    End Property

    Private _Key As String
    Public Property Key As String
        Get
            Return _Key
        End Get
        Set(value As String)
            _Key = value
        End Set
    End Property


    Private _File As FileInfo
    Public Property File As FileInfo
        Get
            Return _File
        End Get
        Set(value As FileInfo)
            _File = value
        End Set
    End Property

    Private _FileContent As Byte()
    Public Property FileContent As Byte()
        Get
            Return _FileContent
        End Get
        Set(value As Byte())
            _FileContent = value
        End Set
    End Property


    ''' <summary>
    ''' Both constructors overwrite this, so the initial value only matters for instances created
    ''' some other way.
    ''' </summary>
    Private _CannedACL As S3CannedACL = PrivateACL
    Public Property CannedACL As S3CannedACL
        Get
            Return _CannedACL
        End Get
        Set(value As S3CannedACL)
            _CannedACL = value
        End Set
    End Property


    Public Shared PublicReadACL As S3CannedACL = S3CannedACL.PublicRead
    ''' <summary>
    ''' The "private" ACL is BucketOwnerFullControl. These shared fields are not ReadOnly, so
    ''' reassigning one changes the ACL for every later upload that reads it, including
    ''' UploadFileToS3Action.Permission.
    ''' </summary>
    Public Shared PrivateACL As S3CannedACL = S3CannedACL.BucketOwnerFullControl

    ''' <summary>
    ''' One constructor sets File and the other FileContent. If both end up set, Invoke uploads
    ''' File.
    ''' </summary>
    Friend Sub New(file As FileInfo, key As String, bucket As AmazonS3Bucket, permission As S3CannedACL)
        Me.File = file
        Me.Key = key
        Me.Bucket = bucket
        Me.CannedACL = permission
    End Sub

    Friend Sub New(bytes() As Byte, key As String, bucket As AmazonS3Bucket, permission As S3CannedACL)
        Me.FileContent = bytes
        Me.Key = key
        Me.Bucket = bucket
        Me.CannedACL = permission
    End Sub

    Public Overrides Sub Invoke(engine As EngineContext)
        ' Only Bucket is validated. Key and content are passed to S3 as they are.
        If Me.Bucket Is Nothing Then Throw New SydadexException(Language.Literals.DestinationBucketMustBeSpecified)

        Dim request As New PutObjectRequest With {
            .BucketName = Me.Bucket.BucketName,
            .Key = Me.Key,
            .StorageClass = S3StorageClass.ReducedRedundancy,
            .CannedACL = Me.CannedACL
        }

        If Me.File IsNot Nothing Then
            request.FilePath = Me.File.FullName
            ' Refresh reloads the file's metadata so the logged Length reflects the file on disk
            ' now rather than a cached size.
            Me.File.Refresh()
            Logger.WriteLine(String.Format(Language.Literals.UploadToParameterOfParameterBetweenParenthesesStartsParenthesesParameterKb, Me.Bucket.Uri.ToString, Me.File.FullName, CInt(Me.File.Length / 1024)))
        Else
            ' The byte path wraps FileContent in a MemoryStream, which throws if FileContent is
            ' Nothing. Its size is logged as an unrounded Double, so 2560 bytes logs 2.5.
            request.InputStream = New MemoryStream(Me.FileContent)
            Logger.WriteLine(String.Format(Language.Literals.UploadToParameterInThePathParameterBetweenParenthesesStartsParenthesesParameterKb, Me.Bucket.BucketName, Me.Key, Me.FileContent.Length / 1024))
        End If

        engine.AmazonS3(Me.Bucket).PutObjectSync(request)
        Logger.WriteLine(Language.Literals.UploadCompleted)
    End Sub

End Class

<SDL("UploadFileToS3Action")>
<Category("Amazon Web Services")>
Public Class UploadFileToS3Action
    Inherits EngineAction

    Public Property Bucket As AmazonS3Bucket
    Public Property File As FileInfo
    Public Property Path As PathString
    Public Property PublicRead As Boolean = False

    ''' <summary>
    ''' PublicRead = True maps to the public-read ACL, and False to the shared PrivateACL.
    ''' </summary>
    Private ReadOnly Property Permission() As S3CannedACL
        Get
            If Me.PublicRead Then
                Return S3CannedACL.PublicRead
            Else
                Return UploadToS3Action.PrivateACL
            End If
        End Get
    End Property

    Public Overrides Sub Invoke(engine As EngineContext)
        ' Path is converted to web slashes so that it forms the object key.
        Dim action = New UploadToS3Action(Me.File, Me.Path.Value.ToWebSlashes, Me.Bucket, Me.Permission)
        action.Execute(engine)
    End Sub

    Public Overrides Function ToString() As String
        Return $"Upload to S3 ({Me.Path})"
    End Function

End Class

<SDL("UPLOAD DIRECTORY TO S3")>
<Category("Amazon Web Services")>
Public Class UploadDirectoryToS3Action
    Inherits EngineAction

    Public Property Bucket As AmazonS3BucketPath
    Public Property Directory As DirectoryInfo

    Public Overrides Sub Invoke(engine As EngineContext)
        If Me.Bucket Is Nothing Then Throw New SydadexException(Language.Literals.S3BucketWhereUploadDirectoryMustBeSpecified)
        If Me.Directory Is Nothing Then Throw New SydadexException(Language.Literals.DirectoryToUploadMustBeDefined)
        If Not Me.Directory.ExistsNow Then Throw New SydadexException(String.Format(Language.Literals.TheDirectoryDoesNotExistsParameterBetweenParentheses, Me.Directory.FullName))
        ' The logged count is the number of SubActions, which are then all executed through the
        ' engine.
        Logger.WriteLine(String.Format(Language.Literals.UploadOfParameterFilesStarts, Me.SubActions.Count))

        Me.SubActions.Execute(engine)
        Logger.WriteLine(Language.Literals.UploadCompleted)
    End Sub

    Protected Overrides Iterator Function CreateActions() As IEnumerable(Of EngineAction)
        ' Example: with Directory C:\data and file C:\data\img\a.png, if RelativePath gives
        ' img\a.png and the bucket Path is "site", the key becomes "site/img/a.png".
        For Each file As FileInfo In Me.Directory.GetFilesAllDirectories
            Dim relativeKey = Me.Directory.RelativePath(file)
            If Me.Bucket?.Path IsNot Nothing Then relativeKey = Me.Bucket.Path.Combine(relativeKey)
            Yield New UploadFileToS3Action With {.File = file, .Bucket = Me.Bucket?.Bucket, .Path = relativeKey.ToWebSlashes}
        Next
    End Function

End Class
