' Handles each HTTP request in a fixed order: resolve the target method, read the user from the
' web token, check authorization, then let the subclass produce a result. Invoke runs this on a
' worker thread and writes the resulting HttpResponseMessage. Errors are returned as JSON bodies
' built by JsonExceptionMessage.
Imports Microsoft.AspNetCore.Http
Imports System.Reflection
Imports Sydadex.Sql
Imports System.Net.Http

Imports System.Net

Public MustInherit Class ApiMiddleware
    Private NextMiddleware As RequestDelegate

    MustOverride Function GetResponse(request As HttpRequest, method As MethodInfo, user As AuthenticatedUser) As Object
    Public Property Issuer As AuthenticationIssuer

    Public Sub New(ByVal [next] As RequestDelegate)
        NextMiddleware = [next]
    End Sub
    ''' <summary>
    ''' This is the last-resort catch. Failures that escape GetResponse, such as from TryGetMethod
    ''' or GetUser, become a plain 500 carrying the full message instead of the JSON error shape.
    ''' </summary>
    Private Function TryGetResponse(request As HttpRequest) As HttpResponseMessage
        Try
            Return GetResponse(request)
        Catch ex As Exception
            Return ex.FullMessage.ToHttpResponseMessage(HttpStatusCode.InternalServerError)
        End Try
    End Function
    Public Overridable Function GetResponse(request As HttpRequest) As HttpResponseMessage
        Dim method = TryGetMethod(request)
        Dim user = GetUser(request)
        ' Nothing means proceed. A missing method gives 404, and a refused check or a throwing
        ' IsAuthorized gives 401.
        Dim [error] = Me.AuthorizationError(request, method, user)
        If [error] IsNot Nothing Then Return [error].ToHttpResponseMessage
        Try
            Dim response As Object = GetResponse(request, method, user)
            ' A subclass can return a ready HttpResponseMessage to choose its own status. Any
            ' other object is JSON-serialized and sent with 202 Accepted, not 200.
            If TypeOf response Is HttpResponseMessage Then
                Return DirectCast(response, HttpResponseMessage)
            Else
                Return ExtensionesDeObject_Common.JsonSerialize(response).ToJsonTextResponse(HttpStatusCode.Accepted)
            End If
        Catch ex As Exception
            ' Exceptions from the subclass become a 500 whose body names the relevant exception's
            ' type and message.
            Return New JsonExceptionMessage(HttpStatusCode.InternalServerError, request, ex).ToHttpResponseMessage
        End Try
    End Function
    Overridable Function TryGetMethod(request As HttpRequest) As MethodInfo
        Return Common.WebApp.TryGetMethod(request)
    End Function
    Function AuthorizationError(request As HttpRequest, method As MethodInfo, user As AuthenticatedUser) As JsonExceptionMessage
        If method Is Nothing Then
            Return New JsonExceptionMessage(HttpStatusCode.NotFound, request, Nothing)
        Else
            Try
                If IsAuthorized(request, method, user) Then
                    Return Nothing
                Else
                    Return New JsonExceptionMessage(HttpStatusCode.Unauthorized, request, Nothing)
                End If
            Catch ex As Exception
                Return New JsonExceptionMessage(HttpStatusCode.Unauthorized, request, ex)
            End Try
        End If
    End Function
    Overridable Function GetUser(request As HttpRequest) As AuthenticatedUser
        Dim token = request.WebToken
        ' Without a token the user is Nothing, which IsAuthorized treats as anonymous.
        Dim user = token?.User
        ' The token's Username overwrites whatever the user object held.
        If user IsNot Nothing Then user.Username = token.Username
        Return user
    End Function
    Protected Overridable Function IsAuthorized(request As HttpRequest, method As MethodInfo, user As AuthenticatedUser) As Boolean
        ' Marked methods pass with no user. Otherwise any authenticated user passes, and no roles
        ' are checked here.
        If method.AllowAnonymous Then Return True
        Return user IsNot Nothing
    End Function

    Public Async Function Invoke(context As HttpContext) As Task
        ' The synchronous pipeline runs via Task.Run, and its response is written once it
        ' completes.
        Dim response = Await Task.Run(Function() TryGetResponse(context.Request))
        context.Response.WriteMessage(response)
    End Function
End Class
#Region "ApiErrorMessage"
Public Class JsonExceptionMessage
    Public Property StatusCode As HttpStatusCode
    Public Property [Error] As String
    Public Property Exception As String
    Public Property Message As String
    Public Property Method As String
    Public Property Path As String
    Sub New()

    End Sub

    Public Sub New(code As HttpStatusCode, Optional req As HttpRequest = Nothing, Optional ex As Exception = Nothing)
        Me.StatusCode = code
        ' Error holds the status number and text, while Exception and Message stay Nothing when no
        ' exception is given.
        Me.Error = code.NumberAndText

        Me.Method = If(req Is Nothing, Nothing, req.Method.ToString)
        Me.Path = If(req Is Nothing, Nothing, req.Path.ToString.TrimStartingSlash)

        ' The exception is first reduced to its relevant inner exception before its type and
        ' message are recorded.
        ex = If(ex Is Nothing, Nothing, ex.RelevantException)
        Me.Exception = If(ex Is Nothing, Nothing, ex.GetType.FullName)
        Me.Message = If(ex Is Nothing, Nothing, ex.Message)
    End Sub

    Public Function ToHttpResponseMessage() As HttpResponseMessage
        Return Me.JsonSerialize.ToHttpResponseMessage(StatusCode)
    End Function

End Class


#End Region
