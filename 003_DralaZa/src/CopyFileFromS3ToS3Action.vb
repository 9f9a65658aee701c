' Copies an S3 object to another key inside the same bucket through the engine's S3 client, then
' logs the target path.
Imports Amazon.S3
Imports Amazon.S3.Model
Imports ValmeZo
Imports Sydadex.Sql

<SDL("COPY S3 TO S3")>
Public Class CopyFileFromS3ToS3Action
    Inherits EngineAction

    Public Property Bucket As AmazonS3Bucket
    Public Property SourcePath As String
    Public Property TargetPath As String

    Public Overrides Sub Invoke(engine As EngineContext)
        ' Source and destination are the same Bucket. The copy is always stored as reduced
        ' redundancy with a public-read ACL, whatever the source object's settings are.
        Dim request As New CopyObjectRequest() With {
            .DestinationBucket = Me.Bucket.BucketName,
            .SourceBucket = Me.Bucket.BucketName,
            .SourceKey = Me.SourcePath,
            .DestinationKey = Me.TargetPath,
            .StorageClass = S3StorageClass.ReducedRedundancy,
            .CannedACL = S3CannedACL.PublicRead
        }
        engine.AmazonS3(Me.Bucket).CopyObjectSync(request)
        Logger.WriteLine(Me.ToString)
    End Sub

    Public Overrides Function ToString() As String
        Return $"Copy to S3 ({Me.TargetPath})"
    End Function

End Class
