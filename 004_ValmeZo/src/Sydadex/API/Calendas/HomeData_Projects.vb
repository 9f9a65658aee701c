' Flat, mutable record for a project entry: identity, ownership, support and server strings, plus
' a nested HomeData_Projects_LastEvent record.
Imports ValmeZo
Namespace Global.Sydadex.API.Calendas
Public Class HomeData_Projects
    Public Property Id As String
    Public Property Code As String
    Public Property Name As String
    Public Property Description As String
    ''' <summary>
    ''' Both Boolean flags read False until they are set.
    ''' </summary>
    Public Property IsPrivate As Boolean
    Public Property Owner As String
    Public Property OwnerId As String
    Public Property IsOwned As Boolean
    Public Property SupportUrl As String
    Public Property Server As String
    Public Property LastEvent As HomeData_Projects_LastEvent
End Class
End Namespace
