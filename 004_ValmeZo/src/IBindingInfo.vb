' Read-only site binding facts under SDL name BINDING INFO: host, site type, authentication mode
' and anonymous access.
Imports Sydadex.Sql

<SDL("BINDING INFO")>
Public Interface IBindingInfo

    ReadOnly Property Host As String
    ReadOnly Property SiteType As SiteTypes
    ReadOnly Property AuthenticationMode As SydadexAuthenticationMode
    ReadOnly Property AllowAnonymousAccess As Boolean
End Interface
