Imports ValmeZo
Imports Sydadex.Sql

''' <summary>
''' A folder of a bucket: the bucket and the key prefix (without leading slash) the files go under;
''' no Path means the bucket's root.
''' </summary>
<SDL("AMAZON BUCKET PATH")>
Public Class AmazonS3BucketPath

    Public Sub New()
    End Sub

    Public Sub New(bucket As AmazonS3Bucket, path As String)
        Me.Bucket = bucket
        Me.Path = path
    End Sub

    Public Property Bucket As AmazonS3Bucket

    Public Property Path As String

    Public Overrides Function ToString() As String
        Return $"{Bucket?.FilesUri}{Path}"
    End Function

End Class
