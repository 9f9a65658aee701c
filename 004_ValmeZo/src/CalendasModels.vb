' An abstract client for a calendar and pomodoro web API. Subclasses supply four transport verbs:
' Get, Delete, Post and Put. Every other function only builds a relative path by string
' interpolation and hands it, with an optional body, to one of those verbs, returning whatever
' type the verb produces. The class holds no state, so base address, authentication, serialization
' and error handling all live in the subclass, and no call order is required. Two exception types
' at the end carry messages about a missing or an invalid token.
Imports Sydadex.API.Calendas
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Sydadex.Sql

''' <summary>
''' The class declares no fields, so each helper's result depends entirely on how the subclass
''' implements the four verbs for the requested type.
''' </summary>
Public MustInherit Class CalendasControllerClientBase

    ''' <summary>
    ''' Get is bracketed because it is a Visual Basic keyword. T is the type the response is turned
    ''' into, and helpers request HttpResponseMessage, String and model types through this same
    ''' parameter.
    ''' </summary>
    Public MustOverride Function [Get](Of T)(path As String) As T
    Public MustOverride Function Delete(Of T)(path As String) As T
    ''' <summary>
    ''' The body is optional and defaults to Nothing. Helpers such as AcceptInvitation,
    ''' RenewProjectToken and Follow call Post(Of Object, ...) without a body, so implementations
    ''' receive Nothing for obj on those calls.
    ''' </summary>
    Public MustOverride Function Post(Of T1, T2)(path As String, Optional obj As T1 = Nothing) As T2
    Public MustOverride Function Put(Of T1, T2)(path As String, Optional obj As T1 = Nothing) As T2

#Region "Events"

    ''' <summary>
    ''' The path is built by plain interpolation with no escaping. For example, projectId "p1" and
    ''' eventId "e9" give "v1/events/p1/e9", and a slash inside an id would add a path segment.
    ''' </summary>
    Function ReadEvent(projectId As String, eventId As String) As [Event]
        Return [Get](Of [Event])($"v1/events/{projectId}/{eventId}")
    End Function

    Function UpdateEvent(projectId As String, eventId As String, obj As [Event]) As [Event]
        Return Put(Of [Event], [Event])($"v1/events/{projectId}/{eventId}", obj)
    End Function

    ''' <summary>
    ''' Creation posts to the project-level path without an event id. Read, update and delete append
    ''' the id.
    ''' </summary>
    Function CreateEvent(projectId As String, obj As [Event]) As [Event]
        Return Post(Of [Event], [Event])($"v1/events/{projectId}", obj)
    End Function

    Function DeleteEvent(projectId As String, eventId As String) As JsonMessage
        Return Delete(Of JsonMessage)($"v1/events/{projectId}/{eventId}")
    End Function

    ''' <summary>
    ''' This uses the same path as ReadEvent plus "/raw", and it asks for HttpResponseMessage, so
    ''' the caller gets the response itself instead of a deserialized Event.
    ''' </summary>
    Function GetEventRaw(projectId As String, eventId As String) As HttpResponseMessage
        Return [Get](Of HttpResponseMessage)($"v1/events/{projectId}/{eventId}/raw")
    End Function

#End Region


#Region "GitHub"

    ''' <summary>
    ''' GitHub paths have no "v1" prefix, unlike the events, issues and pomodoro groups.
    ''' </summary>
    Function Repository(owner As String, repo As String) As GithubRepository
        Return [Get](Of GithubRepository)($"github/repo/{owner}/{repo}")
    End Function

    ''' <summary>
    ''' ArticleList and FullArticleList differ only in the "articles" versus "full-articles"
    ''' segment. The label variants below add the label as a final segment.
    ''' </summary>
    Function ArticleList(owner As String, repo As String, categoryId As String) As IEnumerable(Of GithubDiscussion)
        Return [Get](Of IEnumerable(Of GithubDiscussion))($"github/articles/{owner}/{repo}/{categoryId}")
    End Function

    Function FullArticleList(owner As String, repo As String, categoryId As String) As IEnumerable(Of GithubDiscussion)
        Return [Get](Of IEnumerable(Of GithubDiscussion))($"github/full-articles/{owner}/{repo}/{categoryId}")
    End Function

    Function FullArticleLabelList(owner As String, repo As String, categoryId As String, label As String) As IEnumerable(Of GithubDiscussion)
        Return [Get](Of IEnumerable(Of GithubDiscussion))($"github/full-articles-label/{owner}/{repo}/{categoryId}/{label}")
    End Function

    Function ArticleLabelList(owner As String, repo As String, categoryId As String, label As String) As IEnumerable(Of GithubDiscussion)
        Return [Get](Of IEnumerable(Of GithubDiscussion))($"github/articles-label/{owner}/{repo}/{categoryId}/{label}")
    End Function

    ''' <summary>
    ''' The three issue lists differ only in the first segment: "issues", "closed-issues" or
    ''' "open-issues".
    ''' </summary>
    Function IssuesList(owner As String, repo As String) As IEnumerable(Of GithubDiscussion)
        Return [Get](Of IEnumerable(Of GithubDiscussion))($"github/issues/{owner}/{repo}")
    End Function

    Function ClosedIssuesList(owner As String, repo As String) As IEnumerable(Of GithubDiscussion)
        Return [Get](Of IEnumerable(Of GithubDiscussion))($"github/closed-issues/{owner}/{repo}")
    End Function

    Function OpenIssuesList(owner As String, repo As String) As IEnumerable(Of GithubDiscussion)
        Return [Get](Of IEnumerable(Of GithubDiscussion))($"github/open-issues/{owner}/{repo}")
    End Function

    Function Article(owner As String, repo As String, id As String) As GithubDiscussion
        Return [Get](Of GithubDiscussion)($"github/article/{owner}/{repo}/{id}")
    End Function

#End Region

    Function GetTimeZones() As IEnumerable(Of SydadexTimeZone)
        Return [Get](Of IEnumerable(Of SydadexTimeZone))($"v1/timezones")
    End Function

    ''' <summary>
    ''' The path is empty, so the request targets whatever base address the subclass combines paths
    ''' with.
    ''' </summary>
    Function GetWelcome() As JsonMessage
        Return [Get](Of JsonMessage)("")
    End Function

    Function GetPageHome() As HomeData
        Return [Get](Of HomeData)($"pages/home")
    End Function

    Function Systeminfo() As RuntimeInfo
        Return [Get](Of RuntimeInfo)($"systeminfo")
    End Function

    Function GetPageInfoProjectFromId(projectId As String) As ProjectInfo
        Return [Get](Of ProjectInfo)($"pages/info/{projectId}")
    End Function

    Function GetPageInfoProject(username As String, shortName As String) As ProjectInfo
        Return [Get](Of ProjectInfo)($"pages/info/{username}/{shortName}")
    End Function

    Function GetPageCalendar(projectId As String) As CalendarData
        Return [Get](Of CalendarData)($"pages/calendar/{projectId}")
    End Function

    Function GetPageProject(projectId As String) As ProjectData
        Return [Get](Of ProjectData)($"pages/project/{projectId}")
    End Function

    ''' <summary>
    ''' Paths in this group, and in Follow, Unfollow and ValidateToken, start with "/" while all
    ''' others are relative. If the subclass resolves paths as relative URIs against a base address,
    ''' a leading slash resolves from the host root instead.
    ''' </summary>
    Function GetApiInterfaceResponse(typeName As String) As HttpResponseMessage
        Return [Get](Of HttpResponseMessage)($"/api/interface/{typeName}")
    End Function

    Function GetApiRequestInterface(controller As String, action As String) As HttpResponseMessage
        Return [Get](Of HttpResponseMessage)($"/api/{controller}/{action}/request")
    End Function

    Function GetApiResponseInterface(controller As String, action As String) As HttpResponseMessage
        Return [Get](Of HttpResponseMessage)($"/api/{controller}/{action}/response")
    End Function

    Function GetAllApiInterfaces() As HttpResponseMessage
        Return [Get](Of HttpResponseMessage)($"/api/interfaces")
    End Function

    ''' <summary>
    ''' The icon is requested as String, so the result is whatever text conversion the subclass's
    ''' Get applies to that response.
    ''' </summary>
    Function GetFavIcon() As String
        Return [Get](Of String)($"favicon.ico")
    End Function

    ''' <summary>
    ''' This returns the raw response of the "exception" endpoint, so callers can inspect the status
    ''' and content themselves.
    ''' </summary>
    Function ExceptionTest() As HttpResponseMessage
        Return [Get](Of HttpResponseMessage)($"exception")
    End Function

#Region "Invitations"

    Function GetInvitations(projectId As String) As IEnumerable(Of Invitation)
        Return [Get](Of IEnumerable(Of Invitation))($"pages/invitations/{projectId}")
    End Function

    Function PostInvitation(projectId As String, obj As Invitation) As Invitation
        Return [Post](Of Invitation, Invitation)($"pages/invitations/{projectId}", obj)
    End Function

    ''' <summary>
    ''' DeleteInvitation and GetInvitation share the same path and differ only in the HTTP verb.
    ''' </summary>
    Function DeleteInvitation(projectId As String, invitationKey As String) As JsonMessage
        Return [Delete](Of JsonMessage)($"pages/invitations/{projectId}/{invitationKey}")
    End Function

    Function GetInvitation(projectId As String, invitationKey As String) As Invitation
        Return [Get](Of Invitation)($"pages/invitations/{projectId}/{invitationKey}")
    End Function

    ''' <summary>
    ''' Acceptance is a POST to the invitation's own path with no body. The Object type argument
    ''' only fills the unused T1.
    ''' </summary>
    Function AcceptInvitation(projectId As String, invitationKey As String) As JsonMessage
        Return [Post](Of Object, JsonMessage)($"pages/invitations/{projectId}/{invitationKey}")
    End Function

#End Region

#Region "Issues"

    Function GetProjectIssues(projectId As String) As IEnumerable(Of Issue)
        Return [Get](Of IEnumerable(Of Issue))($"v1/issues/{projectId}")
    End Function

    Function GetOpenIssues(projectId As String) As IEnumerable(Of Issue)
        Return [Get](Of IEnumerable(Of Issue))($"v1/issues/{projectId}/open")
    End Function

    Function GetClosedIssues(projectId As String) As IEnumerable(Of Issue)
        Return [Get](Of IEnumerable(Of Issue))($"v1/issues/{projectId}/closed")
    End Function

    Function GetIssue(projectId As String, issue As String) As Issue
        Return [Get](Of Issue)($"v1/issues/{projectId}/{issue}")
    End Function

    Function InsertIssue(projectId As String, obj As Issue) As Issue
        Return Post(Of Issue, Issue)($"v1/issues/{projectId}", obj)
    End Function

    Function UpdateIssue(projectId As String, issue As String, obj As Issue) As Issue
        Return Put(Of Issue, Issue)($"v1/issues/{projectId}/{issue}", obj)
    End Function

    ''' <summary>
    ''' This returns String, whereas DeleteEvent, DeleteProject and DeleteTimesheet return
    ''' JsonMessage for the same kind of operation.
    ''' </summary>
    Function DeleteIssue(projectId As String, issue As String) As String
        Return Delete(Of String)($"v1/issues/{projectId}/{issue}")
    End Function

    ''' <summary>
    ''' The import is triggered with a GET, not a POST, on the "import" segment placed before the
    ''' project id.
    ''' </summary>
    Function ImportGithubIssues(projectId As String) As JsonMessage
        Return [Get](Of JsonMessage)($"v1/issues/import/{projectId}")
    End Function

#End Region

#Region "Pomodoros"

    Function GetPomodoroHome() As PomodoroHome
        Return [Get](Of PomodoroHome)($"v1/pomodoro")
    End Function

    Function DeletePomodoro(key As String) As String
        Return [Delete](Of String)($"v1/pomodoro/{key}")
    End Function

    ''' <summary>
    ''' Stopping uses a bodiless PUT and returns the whole PomodoroHome, not just the stopped item.
    ''' </summary>
    Function StopPomodoro(key As String) As PomodoroHome
        Return Put(Of Object, PomodoroHome)($"v1/pomodoro/{key}/stop")
    End Function

#End Region


#Region "Tasks"

    Function GetOpenTasks() As IEnumerable(Of PomodoroTask)
        Return [Get](Of IEnumerable(Of PomodoroTask))($"v1/pomodoro/tasks/open")
    End Function

    Function GetClosedTasks() As IEnumerable(Of PomodoroTask)
        Return [Get](Of IEnumerable(Of PomodoroTask))($"v1/pomodoro/tasks/closed")
    End Function

    Function GetTask(key As String) As PomodoroTask
        Return [Get](Of PomodoroTask)($"v1/pomodoro/tasks/{key}")
    End Function

    Function DeleteTask(key As String) As String
        Return [Delete](Of String)($"v1/pomodoro/tasks/{key}")
    End Function

    Function InsertTask(obj As PomodoroTask) As PomodoroTask
        Return Post(Of PomodoroTask, PomodoroTask)($"v1/pomodoro/tasks", obj)
    End Function

    ''' <summary>
    ''' Closing a task is a bodiless PUT on "/close". UpdateTask sends the full task to the key path
    ''' instead.
    ''' </summary>
    Function CloseTask(key As String) As PomodoroTask
        Return Put(Of Object, PomodoroTask)($"v1/pomodoro/tasks/{key}/close")
    End Function

    Function UpdateTask(key As String, obj As PomodoroTask) As PomodoroTask
        Return Put(Of PomodoroTask, PomodoroTask)($"v1/pomodoro/tasks/{key}", obj)
    End Function

#End Region

#Region "Pomodoro Dedication"

    Function UserDedication() As IEnumerable(Of PomodoroDedication)
        Return [Get](Of IEnumerable(Of PomodoroDedication))($"v1/pomodoro/dedication")
    End Function

    ''' <summary>
    ''' The date, week and month strings are inserted as given, with no format check here. The
    ''' server decides which values it accepts.
    ''' </summary>
    Function GetDailyDedicationReport(yyyymmdd As String) As DedicationReport
        Return [Get](Of DedicationReport)($"v1/pomodoro/dedication/day/{yyyymmdd}")
    End Function

    Function GetWeeklyDedicationReport(week As String) As DedicationReport
        Return [Get](Of DedicationReport)($"v1/pomodoro/dedication/week/{week}")
    End Function

    Function GetMonthlyDedicationReport(month As String) As DedicationReport
        Return [Get](Of DedicationReport)($"v1/pomodoro/dedication/month/{month}")
    End Function

#End Region

    ''' <summary>
    ''' This posts with no body to the same path that GetPomodoroHome reads. The two differ only by
    ''' verb.
    ''' </summary>
    Function NewPomodoro() As Pomodoro
        Return Post(Of Object, Pomodoro)($"v1/pomodoro")
    End Function

    ''' <summary>
    ''' The path has the same shape as UpdateTask with the key "active". The result is a String, not
    ''' a PomodoroTask.
    ''' </summary>
    Function SetActiveTask(obj As PomodoroTask) As String
        Return Put(Of PomodoroTask, String)($"v1/pomodoro/tasks/active", obj)
    End Function

#Region "Projects"

    Function CreateProject(obj As Project) As Project
        Return Post(Of Project, Project)($"v1/calendars", obj)
    End Function

    Function ReadProject(projectId As String) As Project
        Return [Get](Of Project)($"v1/calendars/{projectId}")
    End Function

    ''' <summary>
    ''' Token renewal is a bodiless POST that returns the whole updated Project.
    ''' </summary>
    Function RenewProjectToken(projectId As String) As Project
        Return [Post](Of Object, Project)($"v1/calendars/{projectId}/renew-token")
    End Function

    Function DeleteProject(projectId As String) As JsonMessage
        Return [Delete](Of JsonMessage)($"v1/calendars/{projectId}")
    End Function

    Function UpdateProject(projectId As String, obj As Project) As Project
        Return Put(Of Project, Project)($"v1/calendars/{projectId}", obj)
    End Function

#End Region

#Region "Timesheet"

    Function GetProjectTimesheet(projectId As String) As ProjectTimesheet
        Return [Get](Of ProjectTimesheet)($"v1/timesheet/{projectId}")
    End Function

    Function PostTimesheet(projectId As String, obj As Timesheet) As Timesheet
        Return Post(Of Timesheet, Timesheet)($"v1/timesheet/{projectId}", obj)
    End Function

    ''' <summary>
    ''' Unlike GetTimesheet and DeleteTimesheet, the path carries only projectId. Anything
    ''' identifying the record travels in obj.
    ''' </summary>
    Function PutTimesheet(projectId As String, obj As Timesheet) As Timesheet
        Return Put(Of Timesheet, Timesheet)($"v1/timesheet/{projectId}", obj)
    End Function

    Function DeleteTimesheet(projectId As String, key As String) As JsonMessage
        Return [Delete](Of JsonMessage)($"v1/timesheet/{projectId}/{key}")
    End Function

    Function GetTimesheet(projectId As String, key As String) As Timesheet
        Return [Get](Of Timesheet)($"v1/timesheet/{projectId}/{key}")
    End Function

    ''' <summary>
    ''' These month, week and day lists take no project id, unlike the other timesheet calls.
    ''' </summary>
    Function GetMonthTimesheet(month As String) As IEnumerable(Of Timesheet)
        Return [Get](Of IEnumerable(Of Timesheet))($"v1/timesheet/month/{month}")
    End Function

    Function GetWeekTimesheet(week As String) As IEnumerable(Of Timesheet)
        Return [Get](Of IEnumerable(Of Timesheet))($"v1/timesheet/week/{week}")
    End Function

    Function GetDayTimesheet(yyyymmdd As String) As IEnumerable(Of Timesheet)
        Return [Get](Of IEnumerable(Of Timesheet))($"v1/timesheet/day/{yyyymmdd}")
    End Function

#End Region

#Region "User Profile"
    ''' <summary>
    ''' No id appears in the profile paths, so which profile is read or changed depends entirely on
    ''' what the subclass sends with the request.
    ''' </summary>
    Function ReadProfile() As UserData
        Return [Get](Of UserData)($"v1/profile")
    End Function

    Function RenewUserToken() As UserData
        Return [Post](Of Object, UserData)($"v1/profile/renew-token")
    End Function

    Function UpdateProfile(obj As UserData) As UserData
        Return Put(Of UserData, UserData)($"v1/profile", obj)
    End Function

#End Region

#Region "Follow & Unfollow projects"

    ''' <summary>
    ''' Follow and Unfollow are both bodiless POSTs that differ only in the path segment.
    ''' </summary>
    Function Follow(projectId As String) As JsonMessage
        Return [Post](Of Object, JsonMessage)($"/v1/follow/{projectId}")
    End Function

    Function Unfollow(projectId As String) As JsonMessage
        Return [Post](Of Object, JsonMessage)($"/v1/unfollow/{projectId}")
    End Function

    ''' <summary>
    ''' The token is placed directly in the URL path, not in a header or body.
    ''' </summary>
    Function ValidateToken(token As String) As JsonMessage
        Return [Get](Of JsonMessage)($"/v1/token/{token}")
    End Function

#End Region

End Class

''' <summary>
''' This exception has no message parameter. Its text always comes from the
''' CalendasIdAndCalendasTokenMustBeSpecified entry in Language.Literals.
''' </summary>
Public Class CalendasTokenMissingException
    Inherits SydadexException

    Sub New()
        MyBase.New(Language.Literals.CalendasIdAndCalendasTokenMustBeSpecified)
    End Sub

End Class

''' <summary>
''' The given message is passed unchanged to SydadexException.
''' </summary>
Public Class InvalidCalendasTokenException
    Inherits SydadexException

    Sub New(message As String)
        MyBase.New(message)
    End Sub

End Class
