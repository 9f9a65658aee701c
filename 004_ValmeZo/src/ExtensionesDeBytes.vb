Imports Sydadex.Sql
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.IO
Imports Microsoft.AspNetCore.Http
Imports System.Runtime.CompilerServices

Partial Public Module ExtensionesDeBytes
  <Extension>
  Public Function ToHttpResponse(content As Byte(), filename As String,
    Optional mimeType As MimeType = MimeType.xlsx) As HttpResponseMessage

    ' The caller's byte array backs the stream, so it must not be changed until the response is
    ' sent.
    Dim response As New HttpResponseMessage With {
      .Content = New StreamContent(New MemoryStream(content))
    }

    response.Content.SetContentType(mimeType)
    ' Attachment makes browsers download the file.
    response.Content.Headers.ContentDisposition =
      New ContentDispositionHeaderValue("attachment") With {
        .FileName = filename
      }

    Return response
  End Function

End Module
