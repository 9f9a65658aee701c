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

  ''' <summary>
  ''' The number the last four bytes write, the first of them the highest ("FF D2 47 26" gives
  ''' &amp;HFFD24726).
  ''' </summary>
  <System.Runtime.CompilerServices.Extension()>
  Public Function ToInteger(bytes As Byte()) As Integer
    Dim value As UInteger = 0
    For Each b In bytes.Skip(Math.Max(0, bytes.Length - 4))
      value = (value << 8) Or b
    Next
    Return BitConverter.ToInt32(BitConverter.GetBytes(value), 0)
  End Function

  ''' <summary>
  ''' The number the last eight bytes write, the first of them the highest (a rowversion).
  ''' </summary>
  <System.Runtime.CompilerServices.Extension()>
  Public Function ToLong(bytes As Byte()) As Long
    Dim value As ULong = 0
    For Each b In bytes.Skip(Math.Max(0, bytes.Length - 8))
      value = (value << 8) Or b
    Next
    Return BitConverter.ToInt64(BitConverter.GetBytes(value), 0)
  End Function

  ''' <summary>
  ''' The text the bytes hold: UTF-8 unless they start with the mark of another encoding.
  ''' </summary>
  <System.Runtime.CompilerServices.Extension()>
  Public Function GetString(bytes As Byte()) As String
    If bytes Is Nothing Then Return Nothing
    Using reader As New IO.StreamReader(New IO.MemoryStream(bytes), Text.Encoding.UTF8, detectEncodingFromByteOrderMarks:=True)
      Return reader.ReadToEnd()
    End Using
  End Function

End Module
