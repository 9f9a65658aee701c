' Mutable project record grouping display text, owner and repository strings, privacy, token,
' support and server settings.
Imports ValmeZo
Namespace Global.Sydadex.API.Calendas
Public Class Project
    Public Property Id As String
    Public Property Name As String
    Public Property ShortName As String
    Public Property Description As String
    Public Property TimeZone As String

    Public Property OwnerId As String
    Public Property GithubOwner As String
    Public Property RepositoryName As String

    Public Property IsPrivate As Boolean
    Public Property Token As String
    Public Property SupportUrl As String
    Public Property Server As String

    ''' <summary>
    ''' Kept apart from Id; nothing here ties the two values together.
    ''' </summary>
    Public Property ProjectCode As String
End Class
End Namespace
