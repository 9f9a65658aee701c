' Copies between the framework's HttpResponseMessage and the ASP.NET Core HttpResponse in both
' directions, carrying status, content type, Location, a custom exception marker header and the
' body, and adds a wildcard CORS header to outgoing messages. The status-code overload of
' WriteMessage builds a message from the code and writes it through the main overload.
Imports System.Runtime.CompilerServices
Imports System.IO
Imports Microsoft.AspNetCore.Http
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Web

Public Module ExtensionesDeHttpResponse
    ''' <summary>
    ''' Copies status, content type, Location or the X-SydadexWebException marker, content disposition
    ''' and body into the ASP.NET Core response.
    ''' </summary>
    <Extension>
    Public Sub WriteMessage(response As HttpResponse, msg As HttpResponseMessage)
        response.StatusCode = msg.StatusCode
        response.ContentType = msg.ContentType
        Dim content = msg.Content
        'Headers
        If msg.Headers.Location IsNot Nothing Then
            ' Location takes precedence over the exception marker, so a message that has both only
            ' gets Location copied.
            response.Headers.SetLocation(msg.Headers.Location)
        ElseIf msg.Headers.Contains("X-SydadexWebException") Then
            response.Headers.SetSydadexWebException()
        End If
        response.Headers.SetContentDisposition(msg.Content?.Headers?.ContentDisposition)
        'Body
        If TypeOf content Is StringContent Then
            ' String content is written as text, and the method returns here so the same body is
            ' not written a second time as bytes below.
            response.WriteAsync(msg.Content.ReadAsStringAsync.Result).Wait()
            Return
        End If
        If msg.Content IsNot Nothing Then
            Dim bytes = msg.Content.ReadAsByteArrayAsync.Result
            response.Body.WriteAsync(bytes, 0, bytes.Length).Wait()
        End If
    End Sub

    <Extension>
    Public Sub WriteMessage(response As HttpResponse, statusCode As HttpStatusCode)
        response.WriteMessage(statusCode.ToHttpResponseMessage(Nothing))
    End Sub

    <Extension>
    Public Function ToHttpResponseMessage(response As HttpResponse) As HttpResponseMessage
        Dim bytes = response.Body.ToByteArray
        Dim rslt = New HttpResponseMessage
        rslt.StatusCode = response.StatusCode
        rslt.Content = New StreamContent(New MemoryStream(bytes))
        rslt.Content.Headers.ContentType = ContentTypeString.GetMediaType(response.ContentType)
        ' An empty Location header maps to Nothing; otherwise the value may be either relative or
        ' absolute.
        rslt.Headers.Location = If(response.Headers.Location.Count = 0, Nothing, New Uri(response.Headers.Location.ToString, UriKind.RelativeOrAbsolute))
        If response.Headers.ContainsKey("X-SydadexWebException") Then
            rslt.Headers.Add("X-SydadexWebException", response.Headers("X-SydadexWebException").Single.ToString)
        End If
        Return rslt
    End Function

    <Extension>
    Public Function AddCors(message As HttpResponseMessage) As HttpResponseMessage
        Dim key = "Access-Control-Allow-Origin"
        If message.Headers.Contains(key) Then
            ' Any existing value is removed first because Add would append to it rather than
            ' replace it.
            message.Headers.Remove(key)
        End If
        message.Headers.Add(key, "*")
        Return message
    End Function
End Module
