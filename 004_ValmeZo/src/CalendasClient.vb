Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Sydadex.API.Calendas
Imports Sydadex.Sql
Imports Microsoft.AspNetCore.WebUtilities

Partial Public Class CalendasClient
    Inherits CalendasControllerClientBase

    ''' <summary>
    ''' Set only by the string constructor; when present, GetUrl adds it to every request as the
    ''' token query parameter.
    ''' </summary>
    Public ReadOnly Property CalendasToken As String
    ''' <summary>
    ''' Filled from a WebToken by the other constructor and passed with every HTTP call; either
    ''' credential may be Nothing.
    ''' </summary>
    Public Property AuthorizationHeader As String
    Public Sub New(calendasToken As String)
        Me._CalendasToken = calendasToken
    End Sub

    Public Sub New(token As WebToken)
        Me.AuthorizationHeader = token.AuthorizationHeader
    End Sub
    ''' <summary>
    ''' The event's Id picks the call: a Nothing Id means a new event and is created, and any other
    ''' Id updates that event in its calendar.
    ''' </summary>
    Public Function UpsertEvent(ev As Sydadex.API.Calendas.Event, token As String) As Sydadex.API.Calendas.Event
        If ev.Id Is Nothing Then
            Return CreateEvent(ev.Calendar, ev)
        Else
            Return UpdateEvent(ev.Calendar, ev.Id, ev)
        End If
    End Function
    Public Overloads Function DeleteEvent(ev As Sydadex.API.Calendas.Event) As JsonMessage
        Return DeleteEvent(ev.Calendar, ev.Id)
    End Function

    ''' <summary>
    ''' Returns the server's message for the query token and turns a not-found token into a specific
    ''' exception the caller can catch.
    ''' </summary>
    Public Overloads Function ValidateToken() As String
        'SydadexWebException {System.Net.WebException: El servidor remoto devolvió un error: (404) No encontrado.'.}
        Try
            Return ValidateToken(Me.CalendasToken).Message
        Catch ex As SydadexWebException
            ' If the error text yields no object, json is Nothing, the ?. test is not true, and
            ' the original exception is rethrown.
            Dim json = ex.Message.TryJsonDeserialize(Of JsonExceptionMessage)
            If json?.Exception = "Sydadex.Calendas.TokenNotFoundException" Then
                Throw New InvalidCalendasTokenException(json.Message)
            End If
            ' Bare Throw keeps the original stack trace for every other failure.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Example: path "events" with token abc gives the Calendas API base joined with events, plus
    ''' ?token=abc; with no token the query is left off.
    ''' </summary>
    Private Function GetUrl(path As String) As Uri
        Dim url = Uris.ApiCalendasUri.CombineUrl(path)
        If Me.CalendasToken IsNot Nothing Then
            url = url.AddQuery("token", Me.CalendasToken)
        End If
        Return url
    End Function

    Public Overrides Function [Get](Of T)(path As String) As T
        ' A raw call gives the answer itself, not a body read into one.
        If GetType(T) Is GetType(HttpResponseMessage) Then Return CType(CObj(GetUrl(path).HttpGetResponse(AuthorizationHeader)), T)
        ' Every other type is read from the JSON body.
        Return GetUrl(path).DownloadJson(Of T)(AuthorizationHeader)
    End Function

    Public Overrides Function [Delete](Of T)(path As String) As T
        Dim txt = GetUrl(path).HttpDelete(AuthorizationHeader)
        Return txt.JsonDeserialize(Of T)
    End Function

    ''' <summary>
    ''' A missing obj sends a Nothing body; the reply text is deserialized into T2.
    ''' </summary>
    Public Overrides Function [Post](Of T1, T2)(path As String, Optional obj As T1 = Nothing) As T2
        Dim txt = GetUrl(path).HttpPost(obj?.JsonSerialize, MimeType.Json, AuthorizationHeader)
        Return txt.JsonDeserialize(Of T2)
    End Function


    Public Overrides Function [Put](Of T1, T2)(path As String, Optional obj As T1 = Nothing) As T2
        ' Put marks the body as UTF-8 JSON, while Post sends plain JSON.
        Dim txt = GetUrl(path).HttpPut(obj?.JsonSerialize, MimeType.JsonUtf8, AuthorizationHeader)
        Return txt.JsonDeserialize(Of T2)
    End Function
End Class
