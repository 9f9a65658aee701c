Imports System.Net.Http

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' A node of a catalog's REST API tree: a path (with ":name#Type" variable parts), the verbs
    ''' it allows, the data it returns and the authorizations that guard it.
    ''' </summary>
    Public Interface IApiResource

        Property Path As String
        Property Description As String
        Property DefaultValue As String
        Property AllowGET As Boolean
        Property AllowPOST As Boolean
        Property PostToParent As Boolean
        Property AllowPUT As Boolean
        Property AllowDELETE As Boolean
        Property Items As IEnumerable(Of IApiResource)
        Property Authorizations As IEnumerable(Of IAuthorization)
        Property Table As String
        Property Data As IApiData
        ReadOnly Property FullPath As String
        ReadOnly Property SamplePath As String
        ReadOnly Property AllowedMethods As IEnumerable(Of HttpMethod)

    End Interface

End Namespace
