Imports Amazon.Runtime
Imports Amazon.S3
Imports ValmeZo
Imports Sydadex.Sql

Partial Public Class AmazonKey
    Implements IDriveCredentials

    ''' <summary>
    ''' Checks the key against S3 (at the configured service URL) by listing its buckets; anonymous
    ''' access has nothing to check.
    ''' </summary>
    Public Function Verify() As ExecutionResult Implements IDriveCredentials.Verify
        ' Anonymous access is reported correct without contacting S3.
        If UseAnonymousAccess Then Return New ExecutionResult("Anonymous access", ExecutionResultType.Correct)
        If String.IsNullOrEmpty(AccessKey) OrElse String.IsNullOrEmpty(SecretKey) Then
            Return New ExecutionResult("The access key and the secret key must be specified", ExecutionResultType.Error)
        End If
        Try
            ' The client always uses DefaultRegion; ToAmazonS3Config switches to the configured
            ' service URL when one is set.
            Using client As New AmazonS3Client(Credentials(), AmazonS3Bucket.DefaultRegion.ToAmazonS3Config())
                ' GetAwaiter.GetResult rethrows the request's own exception, not an
                ' AggregateException, so the catch below can match it.
                Dim buckets = client.ListBucketsAsync().GetAwaiter.GetResult.Buckets
                ' A null bucket list counts as 0 and gives "(0 buckets)".
                Return New ExecutionResult($"The credentials are correct ({If(buckets?.Count, 0)} buckets)", ExecutionResultType.Correct)
            End Using
        Catch ex As AmazonServiceException
            ' Only service errors become an Error result; other exceptions reach the caller.
            Return New ExecutionResult($"The credentials are not correct: {ex.Message}", ExecutionResultType.Error)
        End Try
    End Function

End Class
