Imports System.Runtime.CompilerServices
Imports Amazon
Imports Amazon.S3
Imports Amazon.S3.Model
Imports ValmeZo
Imports Sydadex.Sql

Public Module ExtensionesDeAmazonS3

    ''' <summary>
    ''' The AWS region of a system name ("eu-west-1"); Nothing or empty gives the default region
    ''' (us-east-1).
    ''' </summary>
    <Extension()>
    Public Function ToRegionEndpoint(region As String) As RegionEndpoint
        If String.IsNullOrWhiteSpace(region) Then Return RegionEndpoint.USEast1
        Return RegionEndpoint.GetBySystemName(region.Trim)
    End Function

    ''' <summary>
    ''' The S3 client settings for a region: the endpoint is the configured ServiceURL (path-style
    ''' addressing, signed for that region) or, when none is set, the region's own.
    ''' </summary>
    <Extension()>
    Public Function ToAmazonS3Config(region As String) As AmazonS3Config
        Dim serviceUrl = RemoteServicesSettings.AmazonServiceUrl
        If serviceUrl Is Nothing Then
            Return New AmazonS3Config With {.RegionEndpoint = region.ToRegionEndpoint}
        End If
        Return New AmazonS3Config With {
            .ServiceURL = serviceUrl,
            .ForcePathStyle = True,
            .AuthenticationRegion = region.ToRegionEndpoint.SystemName
        }
    End Function

    ''' <summary>
    ''' A client of the bucket's region with the engine's Amazon key, or the bucket's own
    ''' credentials when the engine has none.
    ''' </summary>
    <Extension()>
    Public Function AmazonS3(engine As EngineContext, bucket As IAmazonS3Bucket) As AmazonS3Client
        Dim key As IAmazonKey = engine?.AmazonKey
        If key Is Nothing Then key = TryCast(bucket?.CurrentCredentials, IAmazonKey)
        If key Is Nothing Then Throw New SydadexException("The Amazon key has not been defined.")
        Return key.ToAmazonKey.AmazonS3(bucket)
    End Function

    ''' <summary>
    ''' The key as this project's AmazonKey (another implementation is copied).
    ''' </summary>
    <Extension()>
    Friend Function ToAmazonKey(key As IAmazonKey) As AmazonKey
        If TypeOf key Is AmazonKey Then Return DirectCast(key, AmazonKey)
        Return New AmazonKey(key.AccessKey, key.SecretKey) With {.Name = key.Name, .UseAnonymousAccess = key.UseAnonymousAccess}
    End Function

    ''' <summary>
    ''' Joins a key prefix ("site/img", Nothing for the root) and a relative key with "/"
    ''' (backslashes become "/").
    ''' </summary>
    <Extension()>
    Public Function Combine(keyPrefix As String, relativeKey As String) As String
        Dim prefix = If(keyPrefix, String.Empty).Replace("\", "/").Trim("/"c)
        Dim rest = If(relativeKey, String.Empty).Replace("\", "/").TrimStart("/"c)
        If prefix.Length = 0 Then Return rest
        Return $"{prefix}/{rest}"
    End Function

    <Extension()>
    Public Function PutObjectSync(client As IAmazonS3, request As PutObjectRequest) As PutObjectResponse
        Return Wait(client.PutObjectAsync(request))
    End Function

    <Extension()>
    Public Function GetObjectSync(client As IAmazonS3, request As GetObjectRequest) As GetObjectResponse
        Return Wait(client.GetObjectAsync(request))
    End Function

    <Extension()>
    Public Function CopyObjectSync(client As IAmazonS3, request As CopyObjectRequest) As CopyObjectResponse
        Return Wait(client.CopyObjectAsync(request))
    End Function

    ''' <summary>
    ''' Waits for the request and throws its own exception (an AmazonS3Exception...), not an
    ''' AggregateException.
    ''' </summary>
    Private Function Wait(Of T)(task As Task(Of T)) As T
        Return task.GetAwaiter.GetResult
    End Function

End Module
