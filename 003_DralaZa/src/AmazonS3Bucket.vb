Imports Amazon.S3
Imports Amazon.S3.Model
Imports ValmeZo
Imports Sydadex.Sql

''' <summary>
''' An S3 bucket as a drive: its files are the objects, addressed by key. Locations of the bucket
''' are written "s3://bucket/key".
''' </summary>
<SDL("AMAZON BUCKET")>
Public Class AmazonS3Bucket
    Implements IAmazonS3Bucket

    Public Const DefaultRegion As String = "eu-west-1"

    Public Sub New()
    End Sub

    Public Sub New(bucketName As String)
        Me.BucketName = bucketName
    End Sub

    ''' <summary>
    ''' From an address of the bucket: "s3://bucket/..." or "https://bucket.s3.host/..." (the
    ''' bucket is the host, or its part before ".s3").
    ''' </summary>
    Public Sub New(uri As Uri)
        Dim host = uri.Host
        Dim pos = host.IndexOf(".s3", StringComparison.OrdinalIgnoreCase)
        BucketName = If(pos > 0, host.Substring(0, pos), host)
    End Sub

    Public Property BucketName As String Implements IAmazonS3Bucket.BucketName

    Public Property Region As String = DefaultRegion Implements IAmazonS3Bucket.Region

    Public Property Credentials As IDriveCredentials Implements IDrive.Credentials

    Public Property UseDefaultCredentials As Boolean = False Implements IDrive.UseDefaultCredentials

    <NoSerialize>
    Public ReadOnly Property DefaultCredentials As IDriveCredentials Implements IDrive.DefaultCredentials
        Get
            Return TryCast(Config.Common.Environment, EngineContext)?.AmazonKey
        End Get
    End Property

    <NoSerialize>
    Public ReadOnly Property UniqueName As String Implements IDrive.UniqueName
        Get
            Return $"{CustomProtocols.s3}://{BucketName}"
        End Get
    End Property

    ''' <summary>
    ''' "s3://bucket/": a location's Localizator is this followed by its key.
    ''' </summary>
    <NoSerialize>
    Public ReadOnly Property FilesUri As Uri
        Get
            Return New Uri($"{UniqueName}/")
        End Get
    End Property

    ''' <summary>
    ''' The web address of the bucket: under the configured service URL (path style) or the
    ''' bucket's virtual host on S3.
    ''' </summary>
    <NoSerialize>
    Public ReadOnly Property Uri As Uri
        Get
            Dim serviceUrl = RemoteServicesSettings.AmazonServiceUrl
            If serviceUrl IsNot Nothing Then Return New Uri($"{serviceUrl.TrimEnd("/"c)}/{BucketName}/")
            Return New Uri($"https://{BucketName}.s3.{Region.ToRegionEndpoint.SystemName}.amazonaws.com/")
        End Get
    End Property

    <NoSerialize>
    Public ReadOnly Property Icon16 As Images16 Implements IDrive.Icon16
        Get
            Return Images16.AmazonS3
        End Get
    End Property

    <NoSerialize>
    Public ReadOnly Property Icon32 As Images32 Implements IDrive.Icon32
        Get
            Return Images32.AmazonS3
        End Get
    End Property

    Public Function CreateFileLocation(path As String) As IFileLocation Implements IDrive.CreateFileLocation
        Return New AmazonS3FileLocation(Me, path)
    End Function

    Public Function CreateDirectoryLocation(path As String) As IDirectoryLocation Implements IDrive.CreateDirectoryLocation
        Return New AmazonS3DirectoryLocation(Me, path)
    End Function

    Public Function FilePathFromLocation(location As ILocation) As String Implements IDrive.FilePathFromLocation
        Return TryCast(location, AmazonS3LocationBase)?.Path
    End Function

    Public Function GetFiles() As IEnumerable(Of IFileLocation) Implements IDrive.GetFiles
        Return Keys(String.Empty, True).Where(Function(k) Not k.EndsWith("/")).Select(Function(k) CreateFileLocation(k)).ToList
    End Function

    ''' <summary>
    ''' A client with the drive's current credentials (anonymous when it has none).
    ''' </summary>
    Friend Function Client() As AmazonS3Client
        Dim key = TryCast(Me.CurrentCredentials, IAmazonKey)
        If key Is Nothing Then key = New AmazonKey With {.UseAnonymousAccess = True}
        Return key.ToAmazonKey.AmazonS3(Me)
    End Function

    ''' <summary>
    ''' The keys under a prefix: every one below it, or (not recursive) the objects directly in it
    ''' and its sub-folders, these ending in "/".
    ''' </summary>
    Friend Function Keys(prefix As String, recursive As Boolean) As List(Of String)
        Dim result As New List(Of String)
        Using c = Client()
            Dim request As New ListObjectsV2Request With {.BucketName = BucketName, .Prefix = prefix.NullIfEmpty}
            If Not recursive Then request.Delimiter = "/"
            Dim response As ListObjectsV2Response
            Do
                response = c.ListObjectsV2Async(request).GetAwaiter.GetResult
                If response.S3Objects IsNot Nothing Then result.AddRange(response.S3Objects.Select(Function(o) o.Key))
                If response.CommonPrefixes IsNot Nothing Then result.AddRange(response.CommonPrefixes)
                request.ContinuationToken = response.NextContinuationToken
            Loop While response.IsTruncated.GetValueOrDefault AndAlso request.ContinuationToken IsNot Nothing
        End Using
        Return result
    End Function

    Public Sub Upload(bytes As Byte(), key As String, permission As S3CannedACL)
        Using c = Client(), stream As New IO.MemoryStream(bytes)
            c.PutObjectSync(New PutObjectRequest With {.BucketName = BucketName, .Key = key.TrimStartingSlash, .InputStream = stream, .CannedACL = permission})
        End Using
    End Sub

    Public Function GetBytes(key As String) As Byte()
        Using c = Client(), response = c.GetObjectSync(New GetObjectRequest With {.BucketName = BucketName, .Key = key.TrimStartingSlash}), ms As New IO.MemoryStream
            response.ResponseStream.CopyTo(ms)
            Return ms.ToArray
        End Using
    End Function

    ''' <summary>
    ''' Deletes the object; a key ending in "/" deletes every object under it.
    ''' </summary>
    Public Sub Delete(key As PathString)
        Dim k = key.Value.TrimStartingSlash
        Dim targets = If(k.EndsWith("/"), Keys(k, True), New List(Of String) From {k})
        Using c = Client()
            For Each target In targets
                c.DeleteObjectAsync(BucketName, target).GetAwaiter.GetResult()
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Whether the object exists; a missing object or an access error gives False.
    ''' </summary>
    Public Function FileExists(key As String) As Boolean
        Try
            Return FileExistsWithException(key)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Whether the object exists (for a key ending in "/", whether anything is under it); errors
    ''' other than "not found" (credentials, bucket, network) are thrown.
    ''' </summary>
    Public Function FileExistsWithException(key As String) As Boolean
        Dim k = If(key, String.Empty).TrimStartingSlash
        If k.Length = 0 OrElse k.EndsWith("/") Then
            Using c = Client()
                Dim response = c.ListObjectsV2Async(New ListObjectsV2Request With {.BucketName = BucketName, .Prefix = k.NullIfEmpty, .MaxKeys = 1}).GetAwaiter.GetResult
                Return k.Length = 0 OrElse (response.S3Objects IsNot Nothing AndAlso response.S3Objects.Count > 0)
            End Using
        End If
        Try
            Using c = Client()
                c.GetObjectMetadataAsync(BucketName, k).GetAwaiter.GetResult()
            End Using
            Return True
        Catch ex As AmazonS3Exception When ex.StatusCode = Net.HttpStatusCode.NotFound
            Return False
        End Try
    End Function

    ''' <summary>
    ''' What the current credentials may do with the key: nothing without access to the bucket,
    ''' read when anonymous or only granted reading, read and write when the bucket's ACL gives
    ''' them full control or writing.
    ''' </summary>
    Public Function FilePermission(key As String) As AccessType
        Dim amazonKey = TryCast(Me.CurrentCredentials, IAmazonKey)
        If amazonKey Is Nothing OrElse amazonKey.UseAnonymousAccess Then
            Return If(FileExists(key), AccessType.R, AccessType.D)
        End If
        Try
            Using c = Client()
                Dim acl = c.GetBucketAclAsync(New GetBucketAclRequest With {.BucketName = BucketName}).GetAwaiter.GetResult
                Dim ownerId = acl.Owner?.Id
                Dim writes = If(acl.Grants, New List(Of S3Grant)).Any(Function(g) (g.Permission = S3Permission.FULL_CONTROL OrElse g.Permission = S3Permission.WRITE) AndAlso
                                                                             (g.Grantee?.CanonicalUser = ownerId OrElse ownerId Is Nothing))
                Return If(writes, AccessType.RW, AccessType.R)
            End Using
        Catch ex As AmazonS3Exception
            Return AccessType.D
        End Try
    End Function

    Public Overrides Function ToString() As String
        Return UniqueName
    End Function

End Class
