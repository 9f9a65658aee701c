' Contracts for CML components and headers. A component has only a name. A header bundles its
' route, its variables and optional variables, data context queries, an authorization list, a
' template location and three directory flags.
Imports System.Net
Imports Sydadex.Sql
Imports Microsoft.aspnetcore.Http
Imports Microsoft.aspnetcore.Routing

Public Interface ICmlComponent
    Property Name As String
End Interface

Public Interface ICmlHeader
    Property Route As RouteString
    Property Variables As ExpressionDictionary
    Property OptionalVariables As ExpressionDictionary
    Property DataContextVariables As IEnumerable(Of ISydadexConsulta)
    Property Auth As List(Of Authorization)
    Property Template As ComponentsLocation
    Property IsWebDirectory As Boolean
    Property IsResourcesDirectory As Boolean
    Property IsRoot As Boolean
End Interface
