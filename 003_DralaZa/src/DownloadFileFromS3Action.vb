' Downloads one S3 object into a local file. It first makes sure the target directory exists and
' removes any earlier copy, then streams the response body into a newly created file, logging the
' start, the size and the completion.
Imports System.IO
Imports Amazon.S3
Imports Amazon.S3.Model
Imports ValmeZo
Imports Sydadex.Sql

<SDL("DOWNLOAD FROM S3")>
Public Class DownloadFileFromS3Action
    Inherits EngineAction

    Public Property Bucket As AmazonS3Bucket
    Public Property File As FileInfo
    Public Property Path As String

    Public Overrides Sub Invoke(engine As EngineContext)
        Me.File.Directory.CreateIfNotExists
        Me.File.DeleteIfExists()

        Dim request As New GetObjectRequest With {
            .BucketName = Me.Bucket.BucketName,
            .Key = Me.Path
        }

        Logger.WriteLine(String.Format(Language.Literals.DownloadOfParameterIntoParameterBetweenQuotesStarts, Me.Bucket.Uri.ToString, Me.File.FullName))

        ' The response is disposed only after its stream has been fully copied into the file,
        ' which is closed first by the inner Using.
        Using response As GetObjectResponse = engine.AmazonS3(Me.Bucket).GetObjectSync(request)
            ' CInt rounds half to even, so 1536 bytes (1.5 KB) logs 2 and 2560 bytes (2.5 KB) also
            ' logs 2.
            Logger.WriteLine(String.Format(Language.Literals.FileSizeParameterKb, CInt(response.ContentLength / 1024)))
            Using fileStream As FileStream = IO.File.Create(Me.File.FullName)
                response.ResponseStream.CopyTo(fileStream)
            End Using
        End Using

        Logger.WriteLine(Language.Literals.DownloadComplete)
    End Sub

End Class
