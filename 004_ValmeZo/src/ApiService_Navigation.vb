Imports System.Net.Http
Imports Sydadex.Sql

Partial Public Class ApiService

    Friend Function GetResource(req As ApiRequest) As ApiResource
        Dim Path = req.Path
        Dim Record = GetResource(path, req.Method)
        ' Retrying as a plain GET match tells an unknown route (not found) apart from a known
        ' route that rejects this method.
        If Record Is Nothing Then
            Record = GetResource(path)
            If Record Is Nothing Then Throw New RouteNotFoundApiException
            Throw New MethodNotAllowedApiException
        End If
        ' A resource whose authorizations, or a parent's, do not let the user read it (R, RW or All) is refused, as an
        ' unauthorized catalog is. A PUT, POST or DELETE needs RW or All in the nearest authorizations set, the resource's or a
        ' parent's, as for a location (R only reads).
        If Record.ParentResources.Any(Function(r) req.User.AnonymousIfNull.AutorizacionEfectiva(r.Authorizations).Access = AccessType.D) Then
            Throw New CatalogNotAuthorizedException
        End If
        Dim Nearest = Record.ParentResources.LastOrDefault(Function(r) Not r.Authorizations.IsNullOrEmpty)
        If req.Method <> HttpMethod.Get AndAlso Nearest IsNot Nothing AndAlso
                Not req.User.AnonymousIfNull.AutorizacionEfectiva(Nearest.Authorizations).Access.IsIn(AccessType.RW, AccessType.All) Then
            Throw New CatalogNotAuthorizedException
        End If
        ' Appends, so resolving the same request twice duplicates its variables. A typed value that does not parse (abc for
        ' :id#Number) is a route not found.
        Try
            req.Variables.AddRange(Record.GetVariables(path, req.Method))
        Catch ex As FormatException
            Throw New RouteNotFoundApiException
        End Try
        Return Record
    End Function

    Public Function GetResource(path As String) As ApiResource
        ' Empty segments are dropped, so "/a//b/" matches like "a/b". The first resource in tree
        ' order wins.
        Dim Parts = path.PathParts.SkipEmpties.ToList
        Return AllResources.Where(Function(rec) rec.Match(Parts, HttpMethod.Get)).FirstOrDefault
    End Function

    Public Function GetResource(path As String, method As HttpMethod) As ApiResource
        Dim Parts = path.PathParts.Where(Function(s) Not s.IsNullOrEmpty).ToList
        Return AllResources.
                    Where(Function(rec) rec.allowedMethods.Contains(method)) _
                    .Where(Function(rec)
                               Return Rec.Match(Parts, Method)
                           End Function) _
                    .FirstOrDefault
    End Function


#Region "Find"

    Public Function GetEntityByName(name As String) As ApiData
        Return AllEntities.Where(Function(e) e.EntityName = name).FirstOrDefault
    End Function

#End Region

End Class
