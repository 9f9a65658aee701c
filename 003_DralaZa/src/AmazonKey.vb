' Holds an S3 key pair, an anonymous-access switch and a name that serves both IAmazonKey and
' IDriveCredentials, and turns them into AWS SDK objects. AmazonS3 builds a client configured for
' the bucket's region, using anonymous credentials when the switch is set and the stored keys
' otherwise.
Imports Amazon
Imports Amazon.Runtime
Imports Amazon.S3
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql

Public Class AmazonKey
    Implements IAmazonKey

    Public Sub New()
    End Sub

    Public Sub New(accessKey As String, secretKey As String)
        Me.AccessKey = accessKey
        Me.SecretKey = secretKey
    End Sub

    Public Property UseAnonymousAccess As Boolean Implements IAmazonKey.UseAnonymousAccess
    Public Property Name As String Implements IAmazonKey.Name, IDriveCredentials.Name
    Public Property AccessKey As String Implements IAmazonKey.AccessKey
    Public Property SecretKey As String Implements IAmazonKey.SecretKey

    Friend Function AmazonS3(bucket As IAmazonS3Bucket) As AmazonS3Client

        ' A null bucket and a bucket without a region both end here, since the region supplies the
        ' client configuration.
        If bucket?.Region Is Nothing Then
            Throw New SydadexException(Literals.BucketRegionMustBeSpecified)
        End If

        If Me.UseAnonymousAccess Then
            Return New AmazonS3Client(New AnonymousAWSCredentials(), bucket.Region.ToAmazonS3Config())
        End If

        Return New AmazonS3Client(Me.AccessKey, Me.SecretKey, bucket.Region.ToAmazonS3Config())

    End Function

    ''' <summary>
    ''' Ignores UseAnonymousAccess and always wraps the stored keys, even when they are unset.
    ''' </summary>
    Public Function Credentials() As AWSCredentials
        Return New BasicAWSCredentials(AccessKey, SecretKey)
    End Function

End Class
