' Holds two plain property bags with no logic: one for an event entry and one for a follower
' entry.
Imports ValmeZo
Namespace Global.Sydadex.API.Calendas
Public Class CalendarData_Events
    Public Property Id As String
    Public Property TimeZone As String
    Public Property Name As String
    ''' <summary>
    ''' Nullable, so an event may have no start, end or duration; callers must check HasValue before
    ''' reading the value.
    ''' </summary>
    Public Property StartDate As DateTimeOffset?
    Public Property EndDate As DateTimeOffset?
    Public Property Status As String
    Public Property Duration As Decimal?
    Public Property IssueUrl As String
End Class
Public Class CalendarData_Followers
    Public Property Follower As String
    Public Property Name As String
End Class
End Namespace
