''' <summary>
''' Plain settable container for IServerEndpoint with no logic of its own. It holds the server base
''' Uri and connection name, and string URLs for data, SQL, data without schema and schema. It also
''' holds the authenticated user, the ServerDomainName and IisUserDomainName values, and the minimum
''' supported analysis version as a string.
''' </summary>
Public Class ServerEndpoints
    Implements IServerEndpoint

    Public Property ServerUrl() As Uri Implements IServerEndpoint.ServerUrl
    Public Property ConnectionName() As String Implements IServerEndpoint.ConnectionName


    Public Property DataUrl() As String Implements IServerEndpoint.DataUrl
    Public Property SqlUrl() As String Implements IServerEndpoint.SqlUrl
    Public Property DataWithoutSchematUrl() As String Implements IServerEndpoint.DataWithoutSchematUrl
    Public Property SchemaUrl() As String Implements IServerEndpoint.SchemaUrl

    Public Property User() As AuthenticatedUser Implements IServerEndpoint.User

    Public Property ServerDomainName() As String Implements IServerEndpoint.ServerDomainName
    Public Property IisUserDomainName() As String Implements IServerEndpoint.IisUserDomainName

    Public Property SydadexAnalysisMinimumSupportedVersion As String Implements IServerEndpoint.SydadexAnalysisMinimumSupportedVersion

End Class
