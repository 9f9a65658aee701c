' Plain, mutable data record for a calendar. It holds identity, display and time-zone strings,
' privacy and ownership flags, and its followers and events as sequences of separate record types.
Imports ValmeZo
Namespace Global.Sydadex.API.Calendas
Public Class CalendarData
    Public Property Id As String
    Public Property Code As String
    Public Property Name As String
    Public Property ShortName As String
    Public Property Description As String
    Public Property TimeZone As String

    Public Property IsPrivate As Boolean
    Public Property Owner As String
    Public Property OwnerId As String
    Public Property IsOwned As Boolean
    Public Property IsFollowed As Boolean
    ''' <summary>
    ''' Typed as IEnumerable, so a caller may assign any sequence, including a lazy query or
    ''' Nothing; nothing here checks it.
    ''' </summary>
    Public Property Followers As IEnumerable(Of CalendarData_Followers)
    Public Property Events As IEnumerable(Of CalendarData_Events)

End Class
End Namespace
