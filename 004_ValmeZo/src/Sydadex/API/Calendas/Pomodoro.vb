' Wraps a remote catalog API behind typed calls for users, followers, projects, invitations,
' events, timesheets, issues, and pomodoro tasks, dedications and sessions. Each public function
' builds a relative path with String.Format from fixed segments and the caller's keys. It then
' passes that path to one inherited helper: GetObject, GetObjectArray, Post, Put or Delete. The
' filter object or body object goes along unchanged. The class keeps no state of its own, so calls
' may come in any order after construction. Two plain data classes at the end carry the pomodoro
' home project entries and a single pomodoro session.
Imports ValmeZo
Imports ValmeZo.Reporting
Namespace Global.Sydadex.API.Calendas
''' <summary>
''' No function here checks, trims or encodes its arguments, so each value lands in the path exactly
''' as given. A value containing "/" therefore adds path segments. Because String.Format writes a
''' Nothing argument as an empty string, a missing key yields a path ending in "/".
''' </summary>
Public Class CatalogUserApiService
   Inherits UserApiService
    ''' <summary>
    ''' Hands the ApiService and AuthenticatedUser straight to the base constructor. Whatever
    ''' connection or identity handling they imply is decided there, not here.
    ''' </summary>
    Public Sub New(api As ApiService, user As AuthenticatedUser)
        MyBase.New(api, user)
    End Sub
    ''' <summary>
    ''' This second construction route takes an ICommonCatalog instead and also defers entirely to
    ''' the base class.
    ''' </summary>
    Public Sub New(cat As ICommonCatalog)
        MyBase.New(cat)
    End Sub

    ''' <summary>
    ''' The token fills the last segment as is, so token "t1" gives "Users/get-by-token/t1". The
    ''' optional filter defaults to Nothing and is forwarded untouched.
    ''' </summary>
    Public Function GetUserByToken(ByVal token As String, Optional filter As Object = Nothing) As UserByToken
        Return GetObject(Of UserByToken)(String.Format("Users/get-by-token/{0}", token), filter)
    End Function
    ''' <summary>
    ''' For username "u1" the path is "Users/u1". Insert, Update and Delete below reuse this exact
    ''' path, so the four user-data calls differ only in which inherited helper receives it.
    ''' </summary>
    Public Function GetUserData(ByVal username As String, Optional filter As Object = Nothing) As UserData
        Return GetObject(Of UserData)(String.Format("Users/{0}", username), filter)
    End Function
    ''' <summary>
    ''' Returns whatever string the inherited Post produces. The body object goes to the helper
    ''' typed as UserData.
    ''' </summary>
    Public Function InsertUserData(ByVal username As String, ByVal obj As UserData) As String
        Return Post(Of UserData)(String.Format("Users/{0}", username), obj)
    End Function
    Public Function UpdateUserData(ByVal username As String, ByVal obj As UserData) As String
        Return Put(Of UserData)(String.Format("Users/{0}", username), obj)
    End Function

    ''' <summary>
    ''' Delete receives only the path, with no body and no filter.
    ''' </summary>
    Public Function DeleteUserData(ByVal username As String) As String
        Return Delete(String.Format("Users/{0}", username))
    End Function

    ''' <summary>
    ''' Both keys fill path segments, so ("u1", "c1") gives "Users/u1/follow/c1". Followers have
    ''' get, insert and delete calls here but no update call.
    ''' </summary>
    Public Function GetFollower(ByVal username As String, ByVal calendar As String, Optional filter As Object = Nothing) As Follower
        Return GetObject(Of Follower)(String.Format("Users/{0}/follow/{1}", username, calendar), filter)
    End Function
    Public Function InsertFollower(ByVal username As String, ByVal calendar As String, ByVal obj As Follower) As String
        Return Post(Of Follower)(String.Format("Users/{0}/follow/{1}", username, calendar), obj)
    End Function

    Public Function DeleteFollower(ByVal username As String, ByVal calendar As String) As String
        Return Delete(String.Format("Users/{0}/follow/{1}", username, calendar))
    End Function

    ''' <summary>
    ''' Here the fixed "home" segment comes before the username, giving "Users/home/u1" rather than
    ''' the "Users/u1" shape used for user data.
    ''' </summary>
    Public Function GetHomeData(ByVal username As String, Optional filter As Object = Nothing) As HomeData
        Return GetObject(Of HomeData)(String.Format("Users/home/{0}", username), filter)
    End Function

    ''' <summary>
    ''' Projects are addressed by the calendar key. Get, Insert, Update and Delete all share
    ''' "Projects/{calendar}", for example "Projects/c1".
    ''' </summary>
    Public Function GetProject(ByVal calendar As String, Optional filter As Object = Nothing) As Project
        Return GetObject(Of Project)(String.Format("Projects/{0}", calendar), filter)
    End Function
    Public Function InsertProject(ByVal calendar As String, ByVal obj As Project) As String
        Return Post(Of Project)(String.Format("Projects/{0}", calendar), obj)
    End Function
    Public Function UpdateProject(ByVal calendar As String, ByVal obj As Project) As String
        Return Put(Of Project)(String.Format("Projects/{0}", calendar), obj)
    End Function

    Public Function DeleteProject(ByVal calendar As String) As String
        Return Delete(String.Format("Projects/{0}", calendar))
    End Function

    ''' <summary>
    ''' The fixed second segment is what separates these project lookups. Token "t1" gives
    ''' "Projects/get-by-token/t1".
    ''' </summary>
    Public Function GetProjectByToken(ByVal token As String, Optional filter As Object = Nothing) As ProjectByToken
        Return GetObject(Of ProjectByToken)(String.Format("Projects/get-by-token/{0}", token), filter)
    End Function
    ''' <summary>
    ''' The calendar key "c1" gives "Projects/calendar/c1", while GetProjectData with the same key
    ''' gives "Projects/project/c1".
    ''' </summary>
    Public Function GetCalendarData(ByVal calendar As String, Optional filter As Object = Nothing) As CalendarData
        Return GetObject(Of CalendarData)(String.Format("Projects/calendar/{0}", calendar), filter)
    End Function
    Public Function GetProjectData(ByVal calendar As String, Optional filter As Object = Nothing) As ProjectData
        Return GetObject(Of ProjectData)(String.Format("Projects/project/{0}", calendar), filter)
    End Function
    ''' <summary>
    ''' The month string is written into the path unchanged. Its format is left to the caller and
    ''' the receiving side.
    ''' </summary>
    Public Function GetMonthlyReport(ByVal calendar As String, ByVal month As String, Optional filter As Object = Nothing) As MonthlyReport
        Return GetObject(Of MonthlyReport)(String.Format("Projects/report/{0}/{1}", calendar, month), filter)
    End Function
    ''' <summary>
    ''' Unlike the other project calls, this one is keyed by username and project name rather than
    ''' by calendar.
    ''' </summary>
    Public Function GetProjectInfo(ByVal username As String, ByVal projectName As String, Optional filter As Object = Nothing) As ProjectInfo
        Return GetObject(Of ProjectInfo)(String.Format("Projects/info/{0}/{1}", username, projectName), filter)
    End Function

    ''' <summary>
    ''' Lists use GetObjectArray and the bare collection path "Invitations/c1". InsertInvitation
    ''' posts to that same path. Single-invitation calls append the invitation id as a third
    ''' segment.
    ''' </summary>
    Public Function GetInvitationArray(ByVal calendar As String, Optional filter As Object = Nothing) As IEnumerable(Of Invitation)
        Return GetObjectArray(Of Invitation)(String.Format("Invitations/{0}", calendar), filter)
    End Function
    Public Function GetInvitation(ByVal calendar As String, ByVal invitationId As String, Optional filter As Object = Nothing) As Invitation
        Return GetObject(Of Invitation)(String.Format("Invitations/{0}/{1}", calendar, invitationId), filter)
    End Function
    Public Function InsertInvitation(ByVal calendar As String, ByVal obj As Invitation) As String
        Return Post(Of Invitation)(String.Format("Invitations/{0}", calendar), obj)
    End Function
    Public Function UpdateInvitation(ByVal calendar As String, ByVal invitationId As String, ByVal obj As Invitation) As String
        Return Put(Of Invitation)(String.Format("Invitations/{0}/{1}", calendar, invitationId), obj)
    End Function

    Public Function DeleteInvitation(ByVal calendar As String, ByVal invitationId As String) As String
        Return Delete(String.Format("Invitations/{0}/{1}", calendar, invitationId))
    End Function

    ''' <summary>
    ''' Events follow the same collection/id path shape as invitations, but this class has no call
    ''' that lists a calendar's events.
    ''' </summary>
    Public Function GetEvent(ByVal calendar As String, ByVal id As String, Optional filter As Object = Nothing) As [Event]
        Return GetObject(Of [Event])(String.Format("Events/{0}/{1}", calendar, id), filter)
    End Function
    Public Function InsertEvent(ByVal calendar As String, ByVal obj As [Event]) As String
        Return Post(Of [Event])(String.Format("Events/{0}", calendar), obj)
    End Function
    Public Function UpdateEvent(ByVal calendar As String, ByVal id As String, ByVal obj As [Event]) As String
        Return Put(Of [Event])(String.Format("Events/{0}/{1}", calendar, id), obj)
    End Function

    Public Function DeleteEvent(ByVal calendar As String, ByVal id As String) As String
        Return Delete(String.Format("Events/{0}/{1}", calendar, id))
    End Function

    ''' <summary>
    ''' This call targets the collection-level path "Timesheet/c1" yet returns a single
    ''' ProjectTimesheet object through GetObject, not an array.
    ''' </summary>
    Public Function GetProjectTimesheet(ByVal calendar As String, Optional filter As Object = Nothing) As ProjectTimesheet
        Return GetObject(Of ProjectTimesheet)(String.Format("Timesheet/{0}", calendar), filter)
    End Function
    Public Function GetTimesheet(ByVal calendar As String, ByVal timesheetId As String, Optional filter As Object = Nothing) As Timesheet
        Return GetObject(Of Timesheet)(String.Format("Timesheet/{0}/{1}", calendar, timesheetId), filter)
    End Function
    ''' <summary>
    ''' InsertTimesheet posts to "Timesheet/c1", the same path GetProjectTimesheet reads.
    ''' </summary>
    Public Function InsertTimesheet(ByVal calendar As String, ByVal obj As Timesheet) As String
        Return Post(Of Timesheet)(String.Format("Timesheet/{0}", calendar), obj)
    End Function
    Public Function UpdateTimesheet(ByVal calendar As String, ByVal timesheetId As String, ByVal obj As Timesheet) As String
        Return Put(Of Timesheet)(String.Format("Timesheet/{0}/{1}", calendar, timesheetId), obj)
    End Function

    Public Function DeleteTimesheet(ByVal calendar As String, ByVal timesheetId As String) As String
        Return Delete(String.Format("Timesheet/{0}/{1}", calendar, timesheetId))
    End Function

    ''' <summary>
    ''' The period lookups put a fixed "month", "week" or "day" segment before the username. For
    ''' example, ("u1", "m") gives "Timesheet/month/u1/m".
    ''' </summary>
    Public Function GetMonthTimeSheet(ByVal username As String, ByVal month As String, Optional filter As Object = Nothing) As IEnumerable(Of Timesheet)
        Return GetObjectArray(Of Timesheet)(String.Format("Timesheet/month/{0}/{1}", username, month), filter)
    End Function
    ''' <summary>
    ''' The isoweek string is not checked against any week format before use.
    ''' </summary>
    Public Function GetWeekTimeSheet(ByVal username As String, ByVal isoweek As String, Optional filter As Object = Nothing) As IEnumerable(Of Timesheet)
        Return GetObjectArray(Of Timesheet)(String.Format("Timesheet/week/{0}/{1}", username, isoweek), filter)
    End Function
    ''' <summary>
    ''' The yyyymmdd string is likewise passed through without parsing.
    ''' </summary>
    Public Function GetDayTimeSheet(ByVal username As String, ByVal yyyymmdd As String, Optional filter As Object = Nothing) As IEnumerable(Of Timesheet)
        Return GetObjectArray(Of Timesheet)(String.Format("Timesheet/day/{0}/{1}", username, yyyymmdd), filter)
    End Function

    ''' <summary>
    ''' Issues mirror invitations. There is a list at "Issues/c1" and single items at
    ''' "Issues/c1/{issueId}".
    ''' </summary>
    Public Function GetProjectIssues(ByVal calendar As String, Optional filter As Object = Nothing) As IEnumerable(Of Issue)
        Return GetObjectArray(Of Issue)(String.Format("Issues/{0}", calendar), filter)
    End Function
    Public Function GetIssue(ByVal calendar As String, ByVal issueId As String, Optional filter As Object = Nothing) As Issue
        Return GetObject(Of Issue)(String.Format("Issues/{0}/{1}", calendar, issueId), filter)
    End Function
    Public Function InsertIssue(ByVal calendar As String, ByVal obj As Issue) As String
        Return Post(Of Issue)(String.Format("Issues/{0}", calendar), obj)
    End Function
    Public Function UpdateIssue(ByVal calendar As String, ByVal issueId As String, ByVal obj As Issue) As String
        Return Put(Of Issue)(String.Format("Issues/{0}/{1}", calendar, issueId), obj)
    End Function

    Public Function DeleteIssue(ByVal calendar As String, ByVal issueId As String) As String
        Return Delete(String.Format("Issues/{0}/{1}", calendar, issueId))
    End Function

    ''' <summary>
    ''' The fixed "open" and "closed" segments sit where a task id goes in GetPomodoroTask. So
    ''' GetPomodoroTask("u1", "open") builds the same "Pomodoro/u1/tasks/open" path as
    ''' GetOpenTasks("u1").
    ''' </summary>
    Public Function GetOpenTasks(ByVal username As String, Optional filter As Object = Nothing) As IEnumerable(Of PomodoroTask)
        Return GetObjectArray(Of PomodoroTask)(String.Format("Pomodoro/{0}/tasks/open", username), filter)
    End Function
    Public Function GetClosedTasks(ByVal username As String, Optional filter As Object = Nothing) As IEnumerable(Of PomodoroTask)
        Return GetObjectArray(Of PomodoroTask)(String.Format("Pomodoro/{0}/tasks/closed", username), filter)
    End Function
    ''' <summary>
    ''' The task id follows "tasks", so ("u1", "k") gives "Pomodoro/u1/tasks/k". Update and Delete
    ''' reuse this path.
    ''' </summary>
    Public Function GetPomodoroTask(ByVal username As String, ByVal task As String, Optional filter As Object = Nothing) As PomodoroTask
        Return GetObject(Of PomodoroTask)(String.Format("Pomodoro/{0}/tasks/{1}", username, task), filter)
    End Function
    ''' <summary>
    ''' Insert posts to the task collection path without an id segment.
    ''' </summary>
    Public Function InsertPomodoroTask(ByVal username As String, ByVal obj As PomodoroTask) As String
        Return Post(Of PomodoroTask)(String.Format("Pomodoro/{0}/tasks", username), obj)
    End Function
    Public Function UpdatePomodoroTask(ByVal username As String, ByVal task As String, ByVal obj As PomodoroTask) As String
        Return Put(Of PomodoroTask)(String.Format("Pomodoro/{0}/tasks/{1}", username, task), obj)
    End Function

    Public Function DeletePomodoroTask(ByVal username As String, ByVal task As String) As String
        Return Delete(String.Format("Pomodoro/{0}/tasks/{1}", username, task))
    End Function

    ''' <summary>
    ''' Lists dedications for the user from "Pomodoro/u1/dedication" through GetObjectArray.
    ''' InsertPomodoroDedication posts to the same path.
    ''' </summary>
    Public Function GetUserDedication(ByVal username As String, Optional filter As Object = Nothing) As IEnumerable(Of PomodoroDedication)
        Return GetObjectArray(Of PomodoroDedication)(String.Format("Pomodoro/{0}/dedication", username), filter)
    End Function

    ''' <summary>
    ''' The three report calls differ only in the day, month or week segment. For example, ("u1",
    ''' "d") gives "Pomodoro/u1/dedication/report/day/d". All three return a DedicationReport.
    ''' </summary>
    Public Function GetDedicationReport(ByVal username As String, ByVal dedicationDate As String, Optional filter As Object = Nothing) As DedicationReport
        Return GetObject(Of DedicationReport)(String.Format("Pomodoro/{0}/dedication/report/day/{1}", username, dedicationDate), filter)
    End Function
    Public Function GetMonthDedicationReport(ByVal username As String, ByVal month As String, Optional filter As Object = Nothing) As DedicationReport
        Return GetObject(Of DedicationReport)(String.Format("Pomodoro/{0}/dedication/report/month/{1}", username, month), filter)
    End Function
    Public Function GetWeekDedicationReport(ByVal username As String, ByVal isoweek As String, Optional filter As Object = Nothing) As DedicationReport
        Return GetObject(Of DedicationReport)(String.Format("Pomodoro/{0}/dedication/report/week/{1}", username, isoweek), filter)
    End Function
    ''' <summary>
    ''' A dedication id becomes the fourth segment, "Pomodoro/u1/dedication/{dedication}". Update
    ''' and Delete share this path.
    ''' </summary>
    Public Function GetPomodoroDedication(ByVal username As String, ByVal dedication As String, Optional filter As Object = Nothing) As PomodoroDedication
        Return GetObject(Of PomodoroDedication)(String.Format("Pomodoro/{0}/dedication/{1}", username, dedication), filter)
    End Function
    Public Function InsertPomodoroDedication(ByVal username As String, ByVal obj As PomodoroDedication) As String
        Return Post(Of PomodoroDedication)(String.Format("Pomodoro/{0}/dedication", username), obj)
    End Function
    Public Function UpdatePomodoroDedication(ByVal username As String, ByVal dedication As String, ByVal obj As PomodoroDedication) As String
        Return Put(Of PomodoroDedication)(String.Format("Pomodoro/{0}/dedication/{1}", username, dedication), obj)
    End Function

    Public Function DeletePomodoroDedication(ByVal username As String, ByVal dedication As String) As String
        Return Delete(String.Format("Pomodoro/{0}/dedication/{1}", username, dedication))
    End Function

    ''' <summary>
    ''' Reads "Pomodoro/u1/home" as a single PomodoroHome object.
    ''' </summary>
    Public Function GetPomodoroHome(ByVal username As String, Optional filter As Object = Nothing) As PomodoroHome
        Return GetObject(Of PomodoroHome)(String.Format("Pomodoro/{0}/home", username), filter)
    End Function

    ''' <summary>
    ''' Pomodoro ids sit directly under the username, at the same depth as the fixed "home",
    ''' "dedication" and "tasks" segments. So GetPomodoro("u1", "home") builds the same path as
    ''' GetPomodoroHome("u1").
    ''' </summary>
    Public Function GetPomodoro(ByVal username As String, ByVal pomodoroId As String, Optional filter As Object = Nothing) As Pomodoro
        Return GetObject(Of Pomodoro)(String.Format("Pomodoro/{0}/{1}", username, pomodoroId), filter)
    End Function
    ''' <summary>
    ''' Insert posts to "Pomodoro/u1". Update and Delete append the pomodoro id.
    ''' </summary>
    Public Function InsertPomodoro(ByVal username As String, ByVal obj As Pomodoro) As String
        Return Post(Of Pomodoro)(String.Format("Pomodoro/{0}", username), obj)
    End Function
    Public Function UpdatePomodoro(ByVal username As String, ByVal pomodoroId As String, ByVal obj As Pomodoro) As String
        Return Put(Of Pomodoro)(String.Format("Pomodoro/{0}/{1}", username, pomodoroId), obj)
    End Function

    Public Function DeletePomodoro(ByVal username As String, ByVal pomodoroId As String) As String
        Return Delete(String.Format("Pomodoro/{0}/{1}", username, pomodoroId))
    End Function

End Class
    ''' <summary>
    ''' Holds four string values, each kept in its own private field. The setters store any value as
    ''' given, including Nothing, and nothing links the fields to one another.
    ''' </summary>
    Public Class PomodoroHome_Projects
        Private _ProjectKey As String
        Private _ProjectCode As String
        Private _Name As String
        Private _Description As String

        Public Property [ProjectKey]() As String
            Set
                _ProjectKey = Value
            End Set
            Get
                Return _ProjectKey
            End Get
        End Property
        Public Property [ProjectCode]() As String
            Set
                _ProjectCode = Value
            End Set
            Get
                Return _ProjectCode
            End Get
        End Property
        Public Property [Name]() As String
            Set
                _Name = Value
            End Set
            Get
                Return _Name
            End Get
        End Property
        Public Property [Description]() As String
            Set
                _Description = Value
            End Set
            Get
                Return _Description
            End Get
        End Property

    End Class
    ''' <summary>
    ''' This is the body type that GetPomodoro returns and that InsertPomodoro and UpdatePomodoro
    ''' send. Each property simply reads or writes its private field.
    ''' </summary>
    Public Class Pomodoro
        Private _Key As String
        Private _UserName As String
        ''' <summary>
        ''' DateTimeOffset is a value type, so an unset StartDate holds the type's default value
        ''' rather than Nothing.
        ''' </summary>
        Private _StartDate As DateTimeOffset
        ''' <summary>
        ''' WorkDuration is nullable, so "not set" stays distinct from zero. BreakDuration is a
        ''' plain Decimal that starts at 0 and cannot express "missing".
        ''' </summary>
        Private _WorkDuration As Decimal?
        Private _BreakDuration As Decimal

        Public Property [Key]() As String
            Set
                _Key = Value
            End Set
            Get
                Return _Key
            End Get
        End Property
        Public Property [UserName]() As String
            Set
                _UserName = Value
            End Set
            Get
                Return _UserName
            End Get
        End Property
        Public Property [StartDate]() As DateTimeOffset
            Set
                _StartDate = Value
            End Set
            Get
                Return _StartDate
            End Get
        End Property
        ''' <summary>
        ''' Reading WorkDuration returns Nothing until a value is assigned. Callers doing arithmetic
        ''' must check HasValue or supply a fallback first.
        ''' </summary>
        Public Property [WorkDuration]() As Decimal?
            Set
                _WorkDuration = Value
            End Set
            Get
                Return _WorkDuration
            End Get
        End Property
        ''' <summary>
        ''' Because BreakDuration is never Nothing, a zero here cannot tell an explicit zero apart
        ''' from a value that was never set.
        ''' </summary>
        Public Property [BreakDuration]() As Decimal
            Set
                _BreakDuration = Value
            End Set
            Get
                Return _BreakDuration
            End Get
        End Property

    End Class
End Namespace
