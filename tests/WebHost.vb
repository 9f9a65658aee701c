Imports System.IO
Imports System.Reflection
Imports Microsoft.AspNetCore.Builder
Imports Microsoft.AspNetCore.Hosting
Imports Microsoft.AspNetCore.Http
Imports Microsoft.AspNetCore.Http.Extensions
Imports Microsoft.AspNetCore.Mvc
Imports Microsoft.Extensions.Logging
Imports Microsoft.IdentityModel.Tokens
Imports ValmeZo

' The host of the README's example "A web host": the part a program does to serve the web layer.

''' <summary>The application's API: one endpoint, found by WebApp through its Route.</summary>
<ApiController>
Public Class InverseApp
    Inherits WebApp

    <HttpPost, Route("api/inverse")>
    Public Shared Function Inverse(n As Decimal) As Decimal
        Return 1 / n
    End Function
End Class

''' <summary>Answers /api: checks the caller's token with the issuer and runs the endpoint.</summary>
Public Class InverseMiddleware
    Inherits ApiMiddleware

    Public Sub New([next] As RequestDelegate, issuer As AuthenticationIssuer)
        MyBase.New([next])
        Me.Issuer = issuer
    End Sub

    Public Overrides Function GetUser(request As HttpRequest) As AuthenticatedUser
        Dim token = request.AuthorizationToken
        If Not Issuer.IsValid(token) Then Return Nothing
        Return New AuthenticatedUser With {.Username = token.JwtWebTokenUserName, .Mode = SydadexAuthenticationMode.Sydadex}
    End Function

    Public Overrides Function GetResponse(request As HttpRequest, method As MethodInfo, user As AuthenticatedUser) As Object
        Return method.InvokeControllerAction(Nothing, request.Body)
    End Function
End Class

''' <summary>An issuer whose signing keys the host holds.</summary>
Public Class LocalIssuer
    Inherits AuthenticationIssuer

    Public Sub New(issuer As String, keys As JsonWebKeySet)
        MyBase.New(issuer, Nothing)
        _PublicKey = keys
    End Sub
End Class

Public Module WebHost

    ''' <summary>Starts the host on url (port 0: a free one): /api through the middleware, the rest from the site.</summary>
    Public Function Start(site As DirectoryInfo, issuer As AuthenticationIssuer, Optional url As String = "http://127.0.0.1:0") As WebApplication
        WebApp.Endpoints = GetType(InverseApp).ApiControllerEndpoints.ToList
        Dim router As New SiteRouter(site)
        Dim builder = WebApplication.CreateBuilder()
        builder.Logging.ClearProviders()
        builder.WebHost.UseUrls(url)
        Dim app = builder.Build()
        app.MapWhen(Function(c) c.Request.Path.StartsWithSegments("/api"), Sub(api) api.UseMiddleware(Of InverseMiddleware)(issuer))
        app.Run(Function(context)
                    Dim request As New ServerRequest(New Uri(context.Request.GetDisplayUrl), New AuthenticatedUser) With {.IsHttpRequest = True}
                    context.Response.WriteMessage(router.GetResponse(request))
                    Return Task.CompletedTask
                End Function)
        app.StartAsync().Wait()
        Return app
    End Function

End Module
