' Exception for malformed routes: it is built from a raw message, or from a route string or
' segment whose text fills a localized template.
Imports Sydadex.Sql
Public Class RouteException
    Inherits SydadexException
    Public Sub New(msg As String)
        MyBase.New(msg)
    End Sub

    Public Sub New(r As RouteString)
        MyBase.New(String.Format(Language.Literals.BadRouteDefinitionColonParameter, r.ToString))
    End Sub

    Public Sub New(s As RouteSegment)
        MyBase.New(String.Format(Language.Literals.BadSegmentDefinitionColonParameter, s.ToString))
    End Sub


End Class
