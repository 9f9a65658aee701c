Imports Crono.Sql
Imports System.Runtime.CompilerServices
Imports System.Net.Http

Public Module ExtensionesDeHttpContent

    <Extension>
    Public Sub SetContentType(content As HttpContent, file As IO.FileInfo)
        ' The MIME type comes from the file name alone, not from the file's contents.
        Dim contentType = file.Name.ToPathString.MimeType
        SetContentType(content, contentType)
    End Sub

    <Extension>
    Public Sub SetContentType(content As HttpContent, contentType As MimeType)
        SetContentType(content, contentType.DescriptionAttribute)
    End Sub

    <Extension>
    Public Sub SetContentType(content As HttpContent, contentType As String)
        ' A Nothing content type leaves the existing header as it was.
        If Not contentType Is Nothing Then _
            content.Headers.ContentType = New Net.Http.Headers.MediaTypeHeaderValue(contentType)
    End Sub

    <Extension>
    Public Function ReadContent(content As HttpContent) As String
        ' Blocks the calling thread until the whole body has been read.
        Return content.ReadAsStringAsync.Result
    End Function

    <Extension>
    Public Function ContentType(content As HttpContent) As String
        Return content.Headers.ContentType?.ToString
    End Function

End Module
