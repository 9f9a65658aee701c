' Finds the first route file whose Matches accepts a request path and asks it for the response,
' giving Nothing when there are no routes or no match.
Imports System.Runtime.CompilerServices
Imports Microsoft.AspNetCore.Http
Imports System.Net.Http

Public Module ExtensionesDeRoute

    <Extension()> Public Function GetRoute(routes As IEnumerable(Of RouteFile),
                                           path As PathString) As RouteFile
        ' Enumeration order decides which route wins when several match.
        Return routes.Where(Function(r) r.Matches(path)).FirstOrDefault
    End Function

    <Extension()> Public Function GetResponse(routes As IEnumerable(Of RouteFile),
                                              req As ServerRequest) As HttpResponseMessage

        If routes Is Nothing Then Return Nothing
        Dim route As RouteFile = routes.GetRoute(req.Path)
        If route Is Nothing Then Return Nothing
        ' The second argument is passed as Nothing.
        Return route.GetResponse(req, Nothing)

    End Function

End Module
