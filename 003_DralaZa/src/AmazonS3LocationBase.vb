' Base for S3 locations: it pairs an AmazonS3Bucket with an object key exposed as Path. Delete,
' existence checks and parent lookup are all forwarded to the bucket. Only the (bucket, path)
' constructor normalises the key by removing a leading slash. The Path setter stores any value
' unchanged.
Imports ValmeZo
Imports Sydadex.Sql

Public MustInherit Class AmazonS3LocationBase
    Implements IRelativePathLocation

    Private _Key As String

#Region "Properties"
    <NoSerialize>
    Public ReadOnly Property Localizator() As String Implements ILocation.Localizator
        Get
            ' No separator is inserted, so the key is appended straight after the bucket's
            ' FilesUri text.
            Return $"{Bucket.FilesUri.ToString}{Path}"
        End Get
    End Property

    Public Property Bucket As AmazonS3Bucket

    Public Property Path As String Implements IRelativePathLocation.Path
        Get
            Return _Key
        End Get
        Set(value As String)
            _Key = value
        End Set
    End Property

    <NoSerialize>
    Public ReadOnly Property Name As String
        Get
            Return Me.GetName()
        End Get
    End Property
#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(bucket As AmazonS3Bucket, path As String)
        Me.Path = path.TrimStartingSlash
        Me.Bucket = bucket
    End Sub


#End Region

#Region "Methods"

    Public Sub Delete() Implements IRelativePathLocation.Delete
        ' The bucket's Delete takes a PathString, so the key string is converted first.
        Bucket.Delete(CType(Path, PathString))
    End Sub
    Public Function Exists() As Boolean Implements IRelativePathLocation.Exists
        Return Bucket.FileExists(Path)
    End Function

    Public Function ParentDirectory() As IDirectoryLocation Implements IRelativePathLocation.ParentDirectory
        ' The parent is resolved through GetParentDirectory with this location's bucket, so it
        ' stays in the same bucket.
        Return Me.GetParentDirectory(Bucket)
    End Function

#End Region

End Class
