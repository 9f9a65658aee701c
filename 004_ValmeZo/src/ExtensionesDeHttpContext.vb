' Keeps per-request objects in HttpContext.Items, keyed by their type, and derives user-related
' values from them: parse options and an engine context from the stored AuthenticatedUser, and the
' user name and token from the Authorization header. ParseOptions and GetEngineContext need an
' AuthenticatedUser to have been saved earlier under exactly that type. WebToken returns a token
' only when the user pool's desktop client accepts it.
Imports Crono.Sql
Imports System.Runtime.CompilerServices
Imports Microsoft.AspNetCore.Http

''' <summary>
''' Extensiones relacionadas con <see cref="HttpContext"/>
''' </summary>
Public Module ExtensionesDeHttpContext

    <Extension>
    Public Function [Get](Of T)(context As HttpContext) As T
        ' Returns Nothing (the default of T) when no item was saved under exactly T, so an item
        ' saved as a derived type is not found under its base type.
        Return If(context.Items.ContainsKey(GetType(T)), CType(context.Items.Item(GetType(T)), T), Nothing)
    End Function

    <Extension()>
    Public Sub [Save](Of T)(context As HttpContext, item As T)
        Dim type = GetType(T)
        ' Any earlier item is removed first, so saving Nothing clears the slot rather than storing
        ' a null.
        If context.Items.ContainsKey(type) Then context.Items.Remove(type)
        If Not item Is Nothing Then
            context.Items.Add(type, item)
        End If
    End Sub

    ''' <returns>Retorna <see cref="Sql.ParseOptions"/> a partir de <see cref="AuthenticatedUser"/> guardado en <see cref="HttpContext"/></returns>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item>No se permiten Cross-Joins</item>
    ''' </list>
    ''' </remarks>
    <Extension()>
    Public Function ParseOptions(context As HttpContext) As Sql.ParseOptions
        Dim rslt = context.Get(Of AuthenticatedUser).DefaultParseOptions
        ' Cross joins are switched off on the options returned here, whatever the user's defaults
        ' allow.
        rslt.AllowCrossJoins = False
        Return rslt
    End Function


    ''' <returns>Crea un <see cref="EngineContext"/> apartir del <see cref="AuthenticatedUser"/> almacenado ene l <see cref="HttpContext"/></returns>
    <Extension()>
    Public Function GetEngineContext(context As HttpContext, cat As ICommonCatalog) As EngineContext
        Dim rslt = cat.EngineContext
        ' The catalog's engine context takes the request's parse options, so it also carries the
        ' cross-join ban.
        rslt.ParseOptions = context.ParseOptions
        Return rslt
    End Function

    <Extension>
    Public Function RequestedPath(context As HttpContext) As String
        Return context.Request.Path.ToString.TrimStartingSlash
    End Function

    <Extension>
    Public Function RootUri(context As HttpContext) As Uri
        Return context.Request.RootUri
    End Function

    ''' <returns>Regresa el nombre de usuario con el cual se manejaran los valores XUser y XCreo en SQL</returns>
    <Extension>
    Public Function CronoUserName(context As HttpContext) As String
        Return context?.Request?.WebToken?.SydadexUserName
    End Function

    ''' <returns>Regresa el valor del token del usuario</returns>
    <Extension>
    Public Function AuthorizationToken(context As HttpContext) As String
        Return context.Request.AuthorizationToken
    End Function

#Region "HttpRequest"

    <Extension>
    Public Function JwtWebTokenEmail(req As HttpRequest) As String
        Return req?.AuthorizationToken?.JwtWebTokenEmail
    End Function

    <Extension>
    Public Function JwtWebTokenName(req As HttpRequest) As String
        Return req?.AuthorizationToken?.JwtWebTokenName
    End Function

    <Extension>
    Public Function AuthorizationToken(req As HttpRequest) As String
        Dim key = System.Net.HttpRequestHeader.Authorization.ToString
        Dim rslt As Microsoft.Extensions.Primitives.StringValues = req.Headers.GetIfExists(key, Nothing)
        ' Only a header with exactly one value is used; a missing or repeated Authorization header
        ' gives Nothing.
        Return If(rslt.Count = 1, rslt.Single, Nothing)
    End Function

    <Extension>
    Public Function WebToken(req As HttpRequest) As WebToken
        Dim authTokenStr As String = req.AuthorizationToken
        If authTokenStr Is Nothing Then Return Nothing
        Dim authToken As WebToken
        ' For example, "abc|def" gives a token built from abc and def, "abc" gives one with a null
        ' second part, and "a|b|c" gives Nothing.
        Dim cmpnts = authTokenStr.Split("|")
        If cmpnts.Count = 2 Then
            authToken = New WebToken(cmpnts.First, cmpnts.Last)
        ElseIf cmpnts.Count = 1 Then
            authToken = New WebToken(cmpnts.Single, Nothing)
        Else
            Return Nothing
        End If
        If CalendasUserPool.DesktopApplicationClient.IsValid(authToken) Then
            Return authToken
        Else
            Return Nothing
        End If
    End Function

#End Region

End Module
