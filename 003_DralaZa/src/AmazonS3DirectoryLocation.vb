Imports ValmeZo
Imports Sydadex.Sql

''' <summary>
''' A folder of an S3 bucket: the objects whose keys start with Path ("" for the root, otherwise
''' ending in "/").
''' </summary>
<SDL("AMAZON S3 DIRECTORY LOCATION")>
<DriveCredentials(GetType(IAmazonKey))>
Public Class AmazonS3DirectoryLocation
    Inherits AmazonS3LocationBase
    Implements IDirectoryLocation

#Region "Constructors"
    Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' The root of the bucket.
    ''' </summary>
    Public Sub New(bucket As AmazonS3Bucket)
        MyBase.New(bucket, String.Empty)
    End Sub

    Public Sub New(bucket As AmazonS3Bucket, path As String)
        MyBase.New(bucket, AsFolder(path))
    End Sub

    ''' <summary>
    ''' The folder of an address of the bucket ("s3://bucket/dir/" or "https://bucket.s3.host/dir/"),
    ''' read with the drive's default credentials when useDefaultCredentials is set.
    ''' </summary>
    Public Sub New(uri As Uri, useDefaultCredentials As Boolean)
        Me.New(New AmazonS3Bucket(uri) With {.UseDefaultCredentials = useDefaultCredentials}, uri.AbsolutePath)
    End Sub

    Public Sub New(path As GenericPathString)
        Me.New(New AmazonS3Bucket(path.ToString.ToAbsoluteUri), path.Path)
    End Sub
#End Region

    Private Shared Function AsFolder(path As String) As String
        Dim p = If(path, String.Empty).Replace("\", "/").Trim("/"c)
        Return If(p.Length = 0, String.Empty, p & "/")
    End Function

    ''' <summary>
    ''' The key prefix of the folder (the same as Path).
    ''' </summary>
    <NoSerialize>
    Public ReadOnly Property Key As String
        Get
            Return Path
        End Get
    End Property

    <NoSerialize>
    Public ReadOnly Property AbsoluteUri As Uri
        Get
            Return Bucket.Uri.CombineUrl(Path)
        End Get
    End Property

    <NoSerialize>
    Public ReadOnly Property DirectoryName As String Implements IDirectoryLocation.DirectoryName
        Get
            Return Path.TrimEnd("/"c).Split("/"c).Last
        End Get
    End Property

    <NoSerialize>
    Public ReadOnly Property Drive As IDrive Implements IDirectoryLocation.Drive
        Get
            Return Bucket
        End Get
    End Property

    ''' <summary>
    ''' S3 has no folders of its own: like the S3 console, an empty object named after the folder
    ''' makes it exist.
    ''' </summary>
    Public Sub Create() Implements IDirectoryLocation.Create
        If Path.Length > 0 AndAlso Not Bucket.FileExistsWithException(Path) Then Bucket.Upload(Array.Empty(Of Byte), Path, UploadToS3Action.PrivateACL)
    End Sub

    Public Function Combine(filePath As String) As IFileLocation Implements IDirectoryLocation.Combine
        Return New AmazonS3FileLocation(Bucket, Path.Combine(filePath))
    End Function

    Public Function CombineDirectory(directoryPath As String) As AmazonS3DirectoryLocation
        Return New AmazonS3DirectoryLocation(Bucket, Path.Combine(directoryPath))
    End Function

    Private Function CombineDirectoryLocation(directoryPath As String) As IDirectoryLocation Implements IDirectoryLocation.CombineDirectory
        Return CombineDirectory(directoryPath)
    End Function

    ''' <summary>
    ''' The objects of the folder (and of its sub-folders with AllDirectories) whose name matches
    ''' the pattern ("*.txt"; Nothing or "*" for all).
    ''' </summary>
    Public Function GetFiles(pattern As String, mode As IO.SearchOption) As IEnumerable(Of IFileLocation) Implements IDirectoryLocation.GetFiles
        Return Bucket.Keys(Path, mode = IO.SearchOption.AllDirectories).
            Where(Function(k) Not k.EndsWith("/") AndAlso (String.IsNullOrEmpty(pattern) OrElse k.Split("/"c).Last.MatchWildCards(pattern))).
            Select(Function(k) New AmazonS3FileLocation(Bucket, k)).
            Cast(Of IFileLocation).ToList
    End Function

    Public Function GetDirectories() As IEnumerable(Of IDirectoryLocation) Implements IDirectoryLocation.GetDirectories
        Return Bucket.Keys(Path, False).
            Where(Function(k) k.EndsWith("/") AndAlso k <> Path).
            Select(Function(k) New AmazonS3DirectoryLocation(Bucket, k)).
            Cast(Of IDirectoryLocation).ToList
    End Function

    ''' <summary>
    ''' The keys below the folder, relative to it.
    ''' </summary>
    Public Function GenerateAccessiblePath() As AccessiblePath Implements IDirectoryLocation.GenerateAccessiblePath
        Return Bucket.Keys(Path, True).Select(Function(k) k.Substring(Path.Length)).Where(Function(k) k.Length > 0).ToAccessiblePath()
    End Function

    Public Overrides Function ToString() As String
        Return Localizator
    End Function

End Class
