Imports System.Net.Http
Imports Sydadex.Sql

''' <summary>
''' A request answered with an error status: Response holds the answer (its status code and
''' content). The message is the text of the answer (the JSON a service sends with its error),
''' or the status and address when the answer is empty.
''' </summary>
Public Class SydadexWebException
    Inherits SydadexException

    Public Sub New(response As HttpResponseMessage, content As String)
        MyBase.New(If(String.IsNullOrWhiteSpace(content), $"{CInt(response.StatusCode)} {response.ReasonPhrase}: {response.RequestMessage?.RequestUri}", content))
        Me.Response = response
        Me.Content = content
    End Sub

    Public ReadOnly Property Response As HttpResponseMessage

    ''' <summary>
    ''' The text of the answer.
    ''' </summary>
    Public ReadOnly Property Content As String

End Class
