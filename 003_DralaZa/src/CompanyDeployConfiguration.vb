''' <summary>
''' Holds deployment settings: a certificate name, build and resource locations, EULA files, release
''' names, and a bucket name that AmazonBucket turns into a new AmazonS3Bucket on every call.
''' </summary>
<Sql.SDL("COMPANY DEPLOY CONFIGURATION")>
Public Class CompanyDeployConfiguration

    Public Property CertificateName As String
    Public Property BucketName As String

    Public Function AmazonBucket() As AmazonS3Bucket
        Return New AmazonS3Bucket(BucketName)
    End Function

    Public Property BuildDirectory As IO.DirectoryInfo
    Public Property EULA As IO.FileInfo
    Public Property NugetEULA As IO.FileInfo
    Public Property ResourcesDirectory As IO.DirectoryInfo
    Public Property ReleaseNames As IEnumerable(Of String)

End Class
