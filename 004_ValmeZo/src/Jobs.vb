' Runs a job's configured actions as one main step and then a set of follow-up steps that report
' how it went. JobAction.CreateActions builds both children: an ExecuteActionsAction wrapping
' Actions, and a JobFinalAction that holds a back reference to the job, so Invoke expects
' CreateActions to have run first. Before the main step, Invoke registers SQL parse variables and
' calls JobStarted to post a Calendas event; the event id it gets back is kept on the final action
' and copied into the variable. The final action then yields only the follow-up steps that are
' configured, logging each one's exception and moving on.
Imports Sydadex.Sql
Imports System.IO
Imports System.Text

<SDL("JOB"),
 Category("Ejecución")>
Public Class JobAction
    Inherits EngineAction

  ''' <summary>
  ''' The default value is what ToString and the log header show when no name is configured.
  ''' </summary>
  Property Name As String = "JobName"

    Property LogContent As IExpression(Of String)
    Property SendLogTo As List(Of String)
  Property OkMark As String = String.Empty
  Property ErrorMark As String = " (ERROR)"

  ''' <summary>
  ''' Optional query whose result table is added to the additional log; when Nothing that section is
  ''' left out.
  ''' </summary>
  Property QueryLog As ISydadexConsulta

  ''' <summary>
  ''' Either one id or two ids joined by "/", resolved by JobFinalAction.ProjectInfo; when Nothing,
  ''' nothing is published to Calendas.
  ''' </summary>
  Property CalendasId As String


  ''' <summary>
  ''' Takes precedence over the engine's Calendas token in SaveInCalendas.
  ''' </summary>
  Property CalendasToken As String

  Property CreateIssue As GithubCreateIssue

  <Content>
  Property Actions As Global.System.Collections.Generic.IEnumerable(Of EngineAction)

  Property MailToAddreses As IEnumerable(Of String)

  ''' <summary>
  ''' Set by CreateActions; the final steps read its status, dates and exception message.
  ''' </summary>
  Public MainAction As EngineAction
  Public FinalAction As JobFinalAction

  ''' <summary>
  ''' The main step is yielded before the final one, and the final action gets Job here so its steps
  ''' can read this job's settings and MainAction.
  ''' </summary>
  Protected Overrides Iterator Function CreateActions() As IEnumerable(Of EngineAction)
    MainAction = New ExecuteActionsAction() With {.Actions = Actions}
    Yield MainAction

    FinalAction = New JobFinalAction()
    FinalAction.Job = Me
    Yield FinalAction


  End Function

  Public Overrides Function LogAction() As EngineAction
    Return MainAction
  End Function

  Public Overrides Sub Invoke(engine As EngineContext)
    ' The variable starts with the current event id ("n.a." if none is stored) and its expression
    ' is reset after JobStarted, so SQL parsed during the main step sees the id of the event just
    ' saved.
    Dim sqlCalendasEventVar As New SqlVariable("CalendasEventId", CalendasEventId.CreateExpression)
    engine.AddParseVariable(sqlCalendasEventVar)
        If DbLogId.HasValue Then
            engine.AddParseVariable(New SqlVariable("LogId", DbLogId.Value.CreateExpression()))
        End If

        Logger.WriteLine($"Job name: {Name}", MessageStyleEnum.Important)
        Logger.WriteLine($"Actions: ")
        Logger.WriteLine(ActionDescription)
        ' An empty job only logs a notice and still runs its final steps, while a null entry
        ' aborts before any Calendas event is posted.
        If Actions.IsNullOrEmpty Then
            Logger.WriteLine($"  { ValmeZo.Language.Literals.ThisJobHasNoActionDefined}", MessageStyleEnum.Important)
        ElseIf Actions.ContainsNull() Then
            Throw New SydadexException(ValmeZo.Language.Literals.UnknownActionExists)
        End If
        Logger.WriteLine(String.Empty)

        Try
            FinalAction.JobStarted(engine)
            sqlCalendasEventVar.Expression = CalendasEventId.CreateExpression
            Execute(MainAction, engine)
        Finally
            ' Runs in Finally so the issue, event and log steps also cover a failed run; the main
            ' step's exception still propagates afterwards.
            Execute(FinalAction.Cast(Of EngineAction), engine)
    End Try

  End Sub


  Public Overrides Function ToString() As String
    Return Name.IfIsNull(MyBase.ToString)
  End Function

  ''' <summary>
  ''' If the query fails, its relevant exception message goes into the log text in place of the
  ''' table.
  ''' </summary>
  Public Overrides Sub AdditionalLog(sb As Global.System.Text.StringBuilder, engine As EngineContext)
    If QueryLog Is Nothing Then Return
    sb.AppendLine()

    sb.AppendLineUnderlined(ValmeZo.Language.Literals.LogInDatabase)
    Try
      sb.AppendLine(Me.QueryLog.Execute(engine).TableToText)
      sb.AppendLine()
    Catch ex As Exception
      sb.AppendLine(ex.RelevantException().Message)
    End Try
  End Sub

  Public ReadOnly Property CalendasEventId As String
    Get
      ' Reads "n.a." until an event id has been stored on the final action.
      Return (FinalAction?.CalendasEventId).IfIsNull("n.a.")
    End Get
  End Property

  ''' <summary>
  ''' Only the root job loads the log table info and passes it to its children before the base
  ''' logging starts.
  ''' </summary>
  Friend Overrides Sub DbLogStart(engine As EngineContext)
    If Me.Parent Is Nothing Then
      LogTable = engine.Connection.GetLogTableInfo
      SetChilds()
    End If
    MyBase.DbLogStart(engine)
  End Sub

End Class

Public Class JobFinalAction
  Inherits EngineAction


  Public Sub New()
    MyBase.New()
  End Sub

  Public Property Job As JobAction

  Private Function CalendasToken() As Object
    Return Job.CalendasToken
  End Function

  Public Sub JobStarted(engine As EngineContext)

    CoreModule.Try(Sub()
                     Me.SaveInCalendas(engine)
                   End Sub)
  End Sub

    Private ReadOnly Property PublishToCalendas As Boolean
        Get
            Return Job.CalendasId IsNot Nothing
        End Get
    End Property

    Private _ProjectInfo As API.Calendas.ProjectInfo


  Public ReadOnly Property ProjectInfo As API.Calendas.ProjectInfo
    Get
            ' Resolved on first use and cached; "abc" gives one id and a lookup by id, "team/proj"
            ' gives a lookup by first and last part, while "a/b/c" returns Nothing uncached, so
            ' the lookup runs again on each access.
            If _ProjectInfo Is Nothing And PublishToCalendas Then
                Dim ids As IEnumerable(Of String) = (Job.CalendasId?.Split("/")).EmptyIfNull
                Dim token = Me.CalendasToken()
                If ids.Count = 1 Then
                    _ProjectInfo = Statics.Calendas.GetPageInfoProjectFromId(token, ids.Single)
                ElseIf ids.Count = 2 Then
                    _ProjectInfo = Statics.Calendas.GetPageInfoProject(token, ids.First, ids.Last)
                Else
                    Return Nothing
                End If
            End If
            Return _ProjectInfo
        End Get
    End Property

  Public ReadOnly Property CalendasKey As String
    Get
      Return ProjectInfo?.Id
    End Get

  End Property

  Public Property CalendasEventId As String

  Public Overrides Sub Invoke(engine As EngineContext)
    For Each a In SubActions()
      Try
        Execute(a, engine)
      Catch ex As Exception
        Logger.WriteLine(ex)
      End Try
    Next
  End Sub

  Public Sub SaveInCalendas(engine As EngineContext)

    ' The job's own token wins; the engine's token is used only when the job has none.
    Dim token As String = Me.Job.CalendasToken.IfIsNull(engine.CalendasToken?.Token)

        If Me.PublishToCalendas Then
            If token IsNot Nothing Then
                Dim currentJob As JobAction = Job
                Dim mainAction As EngineAction = currentJob.MainAction
                ' While the main step is still Waiting the job's own date and status are sent,
                ' later the main step's, so the call from JobStarted and the one from the final
                ' steps describe different stages.
                Dim action As EngineAction = If(mainAction.Status = ActionStatus.Waiting, currentJob, mainAction)
                Dim eve = New API.Calendas.Event With {
              .Id = CalendasEventId,
              .Calendar = CalendasKey,
              .Name = Job.Name,
       .IssueUrl = Me.IssueUrl?.ToString,
              .StartDate = action.Date,
              .Status = action.Status.ToString,
              .EndDate = mainAction.EndExecutionDate,
              .TimeZone = Device.IanaCode,
              .Content = Job.TextLog(engine, False).LogToHtml().ToString,
              .ContentType = TextContentType.HTML.ToString.ToLower
            }
                ' The first call sends no id; the returned id is stored so later calls send it
                ' with the event.
                Dim evento As API.Calendas.Event = Statics.Calendas.UpsertEvent(eve, token)
                CalendasEventId = evento.Id
                Logger.WriteLine($"{ValmeZo.Language.Literals.EventSavedOnCalendasColon} {evento.Id}")
            Else
                Throw New CalendasTokenMissingException
            End If
        End If
    End Sub

  ''' <summary>
  ''' Rethrows after logging and sending a notification, so the step is seen as failed; Invoke of
  ''' this class catches it and goes on.
  ''' </summary>
  Public Sub PostEventToCalendas(engine As EngineContext)
    Try
      Me.SaveInCalendas(engine)
    Catch ex As Exception
      Logger.WriteLine(ex.Message)
      Logger.WriteError(String.Format(ValmeZo.Language.Literals.UnexpectedErrorDuringPostToCalendasParameterBetweenParentheses, ex.Message))

      Dim message = String.Format(ValmeZo.Language.Literals.ExceptionInParameter, NameOf([PostEventToCalendas]))
      Statics.AwsAmazon.TrySendMessageSydadex(message, ex.Message, ex)
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Writes the full text log; any failure is only logged.
  ''' </summary>
  Private Sub SaveLog(engine As EngineContext)
    Try
      Dim logFile As FileInfo = Job.LogFile(engine)
      If logFile IsNot Nothing Then
        logFile.Directory.CreateIfNotExists
        logFile.WriteText(Job.TextLog(engine, True))
        Logger.WriteLine(ValmeZo.Language.Literals.JobSavedLocally)
      Else
        Logger.WriteLine(ValmeZo.Language.Literals.TheLogHasNotBeenSavedLocally)
      End If
    Catch ex As Exception
      Logger?.WriteLine(ex)
    End Try
  End Sub

  Property IssueUrl As Uri

  Public Sub CreateGithubIssue(engine As EngineContext)
    Dim ghub As GithubCreateIssue = Me.Job.CreateIssue
    ' An issue is opened only when the main step did not complete successfully, titled with its
    ' exception message.
    If Not Job.MainAction.IsCompletedSuccefully Then

      Dim title As String = Me.Job.MainAction.ExceptionMessage

      Dim logWithErrors As StringBuilder = New System.Text.StringBuilder()
      logWithErrors.AppendLine(ValmeZo.Language.Literals.AProblemHasOccurredDuringTheLoadJob)
      logWithErrors.AppendLine()
      logWithErrors.AppendLine(Job.MainAction.ExceptionMessage)
      logWithErrors.AppendLine()
      ' Adds the Calendas links when they exist; otherwise an empty line.
      logWithErrors.AppendLine(Me.LogSavedInfo.EmptyIfNull)

      Dim content As String = logWithErrors.ToString
      ' SaveInCalendas puts this URL on the event, and the issue step is yielded before the
      ' Calendas step.
      Me.IssueUrl = Statics.Github.CreateGithubIssue(ghub, title, content)
      Logger.WriteLine($"{ValmeZo.Language.Literals.IssueCreatedOnGithubColon} {IssueUrl}")
    Else
      Logger.WriteLine(ValmeZo.Language.Literals.IssueIsNotCreatedBecauseTheJobCompletedSuccessfully)
    End If
  End Sub


  Public Overrides Function ToString() As String
    Return ValmeZo.Language.Literals.FinalActions
  End Function


    ''' <summary>
    ''' Returns Nothing when publishing is off or the project could not be resolved.
    ''' </summary>
    Public Function LogUrl() As Uri
        If Not Me.PublishToCalendas Or Me.ProjectInfo Is Nothing Then
            Return Nothing
        End If

        Return Uris.Calendas.CombineUrl($"{ProjectInfo.Code}/calendar")

    End Function

  Public Function LogEventUrl() As Uri
    If Not Me.PublishToCalendas Or Me.ProjectInfo Is Nothing Then
      Return Nothing
    End If

    Return Uris.Calendas.CombineUrl($"{ProjectInfo.Code}/event/{Me.CalendasEventId}")

  End Function

  Public Function LogSavedInfo() As String
    If LogUrl() Is Nothing Then Return Nothing

    Dim sb As New StringBuilder
        sb.AppendLine("---")
    sb.AppendLine(String.Format(ValmeZo.Language.Literals.LogSavedOnParameter, LogUrl.ToString))
    sb.AppendLine($"{ValmeZo.Language.Literals.DetailColon} {LogEventUrl()}")
    Return sb.ToString
  End Function

  ''' <summary>
  ''' The issue step comes before the Calendas step so the event can carry the issue link, and each
  ''' step is yielded only when its setting is present.
  ''' </summary>
  Protected Overrides Iterator Function CreateActions() As IEnumerable(Of EngineAction)
    If Job.CreateIssue IsNot Nothing Then
      Yield New TaskAction(AddressOf Me.CreateGithubIssue, ValmeZo.Language.Literals.CreateIssueOnGithub)
    End If

    If PublishToCalendas Then
      Yield New TaskAction(AddressOf Me.PostEventToCalendas, ValmeZo.Language.Literals.AnnotateEventInCalendas)
    End If
        If Not Job.SendLogTo.IsNullOrEmpty Then
            Yield (New SendLogMailAction(Me))
        End If

        ' Checks the default engine context, not the engine the job runs with.
        If EngineContext.Default.BakDirectory IsNot Nothing Then
            Yield New TaskAction(AddressOf Me.SaveLog, ValmeZo.Language.Literals.SaveLocalLog)
        End If


    End Function
End Class
