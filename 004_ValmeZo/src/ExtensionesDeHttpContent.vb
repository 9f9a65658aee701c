' Sets the Content-Type header on HttpContent from a file name, a MimeType or a raw string, reads
' content back as text, and wraps a whole file in a 200 response. The file and MimeType overloads
' both pass through to the string overload, which is the one that writes Content-Type.
Imports Crono.Sql
Imports System.Runtime.CompilerServices
Imports System.Net.Http

Public Module ExtensionesDeHttpContent

    <Extension>
    Public Sub SetContentType(content As HttpContent, file As IO.FileInfo)
        ' A slash is put in front so the bare file name is handled as a path string before its
        ' MIME type is derived from it.
        Dim contentType = ("/" & file.Name).ToPathString.MimeType
        SetContentType(content, contentType)
    End Sub

    <Extension>
    Public Sub SetContentType(content As HttpContent, contentType As MimeType)
        SetContentType(content, contentType.DescriptionAttribute)
    End Sub

    <Extension>
    Public Sub SetContentType(content As HttpContent, contentType As String)
        ' A null type leaves any existing Content-Type header as it is instead of clearing it.
        If Not contentType Is Nothing Then _
            content.Headers.ContentType = New Net.Http.Headers.MediaTypeHeaderValue(contentType)
    End Sub

    <Extension>
    Public Function ReadContent(content As HttpContent) As String
        ' Waits on the async read until the whole body is available as text.
        Return content.ReadAsStringAsync.Result
    End Function

    <Extension>
    Public Function ContentType(content As HttpContent) As String
        Return content.Headers.ContentType?.ToString
    End Function

    ''' <summary>
    ''' The whole file as the response: 200 with its bytes, its content type taken from contentType
    ''' or, when that is Nothing, from the file name, and its name in Content-Disposition.
    ''' </summary>
    <Extension>
    Public Function ToHttpResponse(file As IO.FileInfo, Optional contentType As MimeType? = Nothing) As HttpResponseMessage
        Dim response As New HttpResponseMessage(Net.HttpStatusCode.OK) With {
            .Content = New ByteArrayContent(IO.File.ReadAllBytes(file.FullName))
        }
        If contentType.HasValue Then
            response.Content.SetContentType(contentType.Value)
        Else
            response.Content.SetContentType(file)
        End If
        response.Content.Headers.ContentDisposition = New Net.Http.Headers.ContentDispositionHeaderValue("inline") With {.FileName = file.Name}
        Return response
    End Function

End Module
