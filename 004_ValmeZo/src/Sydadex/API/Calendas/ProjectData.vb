' Carries one project's full view: descriptive and ownership fields plus nested collections of
' recent events, last-year per-date tallies, followers and open issues. It repeats every field of
' ProjectInfo and adds ShortName, SupportUrl, Server, LastEvents, LastYear and OpenIssues. The
' nested classes have the same shapes as the calendar and monthly report item classes, but they
' are separate types, so no value converts implicitly from one to the other.
Imports ValmeZo
Imports Sydadex.API.Users
Imports Sydadex.API.Calendas
Imports Sydadex.API.Issues

Namespace Global.Sydadex.API.Calendas
Public Class ProjectData
    Public Property Id As String
    Public Property Code As String
    Public Property Name As String
    Public Property ShortName As String
    Public Property Description As String
    Public Property TimeZone As String
    ''' <summary>
    ''' Boolean properties default to False, so an unset flag reads as not private, not owned or not
    ''' followed.
    ''' </summary>
    Public Property IsPrivate As Boolean
    Public Property Owner As String
    Public Property OwnerId As String
    Public Property IsOwned As Boolean
    Public Property GithubOwner As String
    Public Property RepositoryName As String
    Public Property SupportUrl As String
    Public Property Server As String
    Public Property IsFollowed As Boolean
    Public Property LastEvents As IEnumerable(Of ProjectData_LastEvents)
    Public Property LastYear As IEnumerable(Of ProjectData_LastYear)
    Public Property Followers As IEnumerable(Of ProjectData_Followers)
    ''' <summary>
    ''' Uses the Issue type from the imported Issues namespace rather than its own nested class.
    ''' </summary>
    Public Property OpenIssues As IEnumerable(Of Issue)
End Class
Public Class ProjectData_Followers
    Public Property Follower As String
    Public Property Name As String
End Class
Public Class ProjectData_LastYear
    Public Property [Date] As Date
    Public Property Count As Integer
    Public Property Correct As Integer
    Public Property [Error] As Integer
    Public Property PctCorrect As Decimal?
End Class
Public Class ProjectData_LastEvents
    Public Property Id As String
    Public Property TimeZone As String
    Public Property Name As String
    Public Property StartDate As DateTimeOffset?
    Public Property EndDate As DateTimeOffset?
    Public Property Status As String
    Public Property Duration As Decimal?
    Public Property IssueUrl As String
End Class
End Namespace
