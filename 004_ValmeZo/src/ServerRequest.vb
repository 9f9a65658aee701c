' Describes one request to the server: its URI, query string, post data, method, user, timing
' marks and per-request named counters. The constructor fixes the URI, path, query string and
' request time. Callers set the other timing marks, CurrentServer and IsHttpRequest. TransformUri
' resolves links against the stored path, or against the full URI when IsHttpRequest is set.
Imports Microsoft.AspNetCore.Http
Imports System.Net.Http
Imports System.Collections.Specialized
Imports System.Runtime.CompilerServices
Imports Crono.Sql

Public Class ServerRequest

    Public Property RequestTime As Date
    Public Property AuthorizationTime As Date
    Public Property EngineCreationTime As Date
    Public Property EngineVariablesAddedTime As Date
    Public Property ResponseCreationTime As Date
    Public Property CurrentServer As SiteRouter
    Public Property CurrentUser As AuthenticatedUser
    Public Property IsHttpRequest As Boolean
    Public Property Method As HttpMethod = HttpMethod.Get
    Public ReadOnly Property Path As PathString
    Public Property PostData As NameValueCollection
    Public Property QueryString As NameValueCollection

    Friend DicCxmlCounter As StringDictionary(Of Integer)
    ''' <summary>
    ''' The dictionary is created on first use. Each call adds one to the count for name and returns
    ''' it, so the first call for a name gives 1 and the second gives 2.
    ''' </summary>
    Public Function AddCounter(name As String) As Integer

        If DicCxmlCounter Is Nothing Then DicCxmlCounter = New StringDictionary(Of Integer)

        With DicCxmlCounter
            If Not .ContainsKey(name) Then
                .Add(name, 1)
            Else
                .Item(name) += 1
            End If
            Return .Item(name)
        End With

    End Function

    Private _RequestedUri As Uri
    Public ReadOnly Property RequestedUri() As Uri
        Get
            Return _RequestedUri
        End Get
    End Property

    Public Sub New(uri As Uri, user As AuthenticatedUser)
        Me.New(uri, Nothing, HttpMethod.Get, user)
    End Sub

    Public Sub New(uri As Uri, postData As NameValueCollection, method As HttpMethod, user As AuthenticatedUser)

        _RequestedUri = uri
        QueryString = uri.QueryString
        Me.PostData = postData
        Me.Method = method
        ' Post data sent with GET turns the request into POST. Any other method given with post
        ' data is kept.
        If Not postData Is Nothing AndAlso method = HttpMethod.Get Then Me.Method = HttpMethod.Post
        Me.RequestTime = Date.Now

        _Path = RequestedUri.AbsolutePathString
        CurrentUser = user

    End Sub

    Public ReadOnly Property AbsolutePathWithoutQueryString As String
        Get
            Return RequestedUri.AbsolutePathWithoutQueryString
        End Get
    End Property

    Public Function TransformUri(url As String) As String

        ' Fragment links and requests with an empty path are returned unchanged.
        If Not Path.HasValue OrElse url.StartsWith("#") Then Return url

        ' IsHttpRequest is False unless a caller sets it, so by default the link is resolved
        ' against the path through PathTo.
        If Not IsHttpRequest Then
            url = Path.PathTo(url)
        Else
            url = RequestedUri.AbsoluteUri.ToUri.CombineUrl("\").CombineUrl(url).ToString
        End If

        Return url
    End Function

End Class
