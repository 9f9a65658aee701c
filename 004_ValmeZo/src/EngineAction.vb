' Base for units of work that an engine runs, tracking timing, status, cancellation and the SQL
' each unit issues. Actions form two trees: CalledActions holds actions actually run beneath this
' one, while SubActions is a cached plan built by CreateActions and linked upward through Parent.
' Cancel and the status setter both raise StatusChanged, and ExecutionStatus derives what
' listeners see from the status and the cancel flag together. Aggregates such as AllActions,
' AllLogMessages and AllSydadexSqlRequests flatten the called tree so that TextLog can report on
' everything run beneath this action.
Imports System.Text
Imports Sydadex.Sql

Public MustInherit Class EngineAction
    Implements ILogMessage

    ''' <summary>
    ''' Date and StartExecutionDate share one backing field, so setting Date is the only way to set
    ''' the start time.
    ''' </summary>
    <NoSerialize>
    Public Property [Date] As Date
        Get
            Return _StartExecutionDate
        End Get
        Set(value As Date)
            _StartExecutionDate = value
        End Set
    End Property
    ''' <summary>
    ''' When the action started (the same as Date).
    ''' </summary>
    <NoSerialize>
    Public ReadOnly Property StartExecutionDate As Date
        Get
            Return _StartExecutionDate
        End Get
    End Property
    <NoSerialize>
    Public Property EndExecutionDate As Date?
        Get
            Return _EndExecutionDate
        End Get
        Set(value As Date?)
            _EndExecutionDate = value
        End Set
    End Property
    ''' <summary>
    ''' While EndExecutionDate is unset the span is measured against the current clock, so it keeps
    ''' growing while the action runs. For example, a start of 10:00:00 and an end of 10:00:12.5
    ''' give 12.5 seconds.
    ''' </summary>
    <NoSerialize>
    Public ReadOnly Property Duration As TimeSpan
        Get
            If Not EndExecutionDate.HasValue Then
                Return Date.Now.Subtract(Me.Date)
            Else
                Return EndExecutionDate.Value.Subtract(Me.Date)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Initialized once when the instance is created, so it stays fixed for the life of the action.
    ''' </summary>
    <NoSerialize>
    Public ReadOnly Property EventCode As String = Maths.RandomPassword(8)
    <NoSerialize>
    Public ReadOnly Property IsError As Boolean
        Get
            Return Me.Status = ActionStatus.Error
        End Get
    End Property

    Private _IsCanceled As Boolean
    <NoSerialize>
    Public Property IsCanceled As Boolean
        Get
            Return _IsCanceled
        End Get
        Set(value As Boolean)
            _IsCanceled = value
        End Set
    End Property
    ''' <summary>
    ''' Only the flag changes, never Status. ExecutionStatus turns the flag into Cancelling or
    ''' Error, so the event raised at the end already reports the cancelled state. Cancellation
    ''' reaches nested actions by recursion through CalledActions.
    ''' </summary>
    Public Overridable Sub Cancel()
        Me.IsCanceled = True
        For Each _action In Me.CalledActions
            _action.Cancel()
        Next
        For Each sydadexSQL As SydadexSqlExecutionRequest In Me.SydadexSqlRequests
            sydadexSQL.Cancel()
        Next
        Me.RaiseStatusChanged()
    End Sub
    Public Function LogFile(engine As EngineContext) As IO.FileInfo
        ' The name joins the computer name, the start date in filename form and the action's type
        ' name. A Nothing log directory makes the method return Nothing instead of a file.
        Dim filename = $"{Device.ComputerName} {ExtensionesDeDate.IsoDateForFilename(Me.Date)} ({Me.ToString()})"
        Dim logDirectory = engine.ActualLogDirectory()
        If logDirectory Is Nothing Then Return Nothing

        Return logDirectory.Combine(filename & ".txt")
    End Function

    Public Event StatusChanged(action As EngineAction, status As ExecutionStatus)
    Private Sub RaiseStatusChanged()
        ' The status passed to handlers is computed at raise time, so it reflects the cancel flag
        ' as well as Status.
        RaiseEvent StatusChanged(Me, ExecutionStatus)
    End Sub
    <NoSerialize>
    Public Property CalledActions As New List(Of EngineAction)
    <NoSerialize>
    Public ReadOnly Property AllActions As IEnumerable(Of EngineAction)
        Get
            ' Flattens the called-action tree, adds this action itself and sorts by start date.
            ' ToList makes the result a snapshot that later calls do not change.
            Return Me.CalledActions.Distinct().AllRecursive(Function(a As EngineAction) a.CalledActions).ConcatOne(Me).OrderBy(Function(a) a.Date).ToList()
        End Get
    End Property
    Public Function AllExceptions() As IEnumerable(Of Exception)
        ' Takes one exception per action and drops nulls. Distinct removes an exception object
        ' that was stored on several actions, so it is listed once.
        Return Me.AllActions.Select(Function(a) a.Exception).Distinct().SkipNulls().ToList()
    End Function
    <NoSerialize>
    Public ReadOnly Logger As New Logger

    ''' <summary>
    ''' Starts as Waiting. The setter raises StatusChanged on every assignment, even when the value
    ''' does not change.
    ''' </summary>
    Private _status As ActionStatus = ActionStatus.Waiting
    <NoSerialize>
    Public Property Status As ActionStatus
        Get
            Return _status
        End Get
        Set(value As ActionStatus)
            _status = value
            RaiseStatusChanged()
        End Set
    End Property
    <NoSerialize>
    Public ReadOnly Property ExecutionStatus() As ExecutionStatus
        Get
            ' A cancelled action that is still executing reports Cancelling, and any other
            ' cancelled action reports Error. Otherwise the value is converted by round-tripping
            ' it through the Sydadex serializer rather than by a cast.
            If IsCanceled AndAlso Me.Status = ActionStatus.Executing Then
                Return ExecutionStatus.Cancelling
            ElseIf Me.IsCanceled Then
                Return ExecutionStatus.Error
            Else
                Return Me.Status.SydadexSerialize().SydadexDeserialize(Of ExecutionStatus)()
            End If
        End Get
    End Property
    <NoSerialize>
    Public ReadOnly Property IsFinished As Boolean
        Get
            Return Me.Status = ActionStatus.Correct Or Me.Status = ActionStatus.Error
        End Get
    End Property
    <NoSerialize>
    Public ReadOnly Property IsCompletedSuccefully As Boolean
        Get
            Return Me.Status = ActionStatus.Correct
        End Get
    End Property
    <NoSerialize>
    Public Property Exception As Exception
    <NoSerialize>
    Public ReadOnly Property ExceptionMessage As String
        Get
            Return Exception?.RelevantException()?.Message
        End Get
    End Property
    ''' <summary>
    ''' Cache for SubActions. Setting it to Nothing makes the next SubActions call run CreateActions
    ''' again.
    ''' </summary>
    Private _SubActions As IEnumerable(Of EngineAction)
    Public Sub ForgetSubActions()
        _SubActions = Nothing
    End Sub
    ''' <summary>
    ''' Does the action's work; EngineContext.Execute calls it between the status and log updates.
    ''' </summary>
    Public MustOverride Sub Invoke(engine As EngineContext)
    ''' <summary>
    ''' Runs a called action nested under this one, through the engine.
    ''' </summary>
    Protected Sub Execute(action As EngineAction, engine As EngineContext)
        engine.Execute(action)
    End Sub
    ''' <summary>
    ''' Runs the actions in order through the engine; after a canceled one the rest are skipped.
    ''' </summary>
    Protected Sub Execute(actions As IEnumerable(Of EngineAction), engine As EngineContext)
        ExtensionesDeEngineActions.Execute(actions, engine)
    End Sub
    Protected Overridable Function CreateActions() As IEnumerable(Of EngineAction)
        ' By default there are no sub-actions. SubActions calls this once and keeps the list until
        ' ForgetSubActions.
        Return {}
    End Function
    Public Function SubActions() As IEnumerable(Of EngineAction)
        If _SubActions Is Nothing Then
            _SubActions = CreateActions().ToList()
        End If
        Return _SubActions
    End Function

    Public Overrides Function ToString() As String
        Return ActionTypeName()
    End Function
    Public Function ActionTypeName() As String
        ' Keeps the text after the last dot of the type name, e.g. "ValmeZo.LoadStep" gives
        ' "LoadStep".
        Return Me.GetType().ToString().Split(".", StringSplitOptions.None).Last()
    End Function
    <NoSerialize>
    Public Property Text As String Implements ILogMessage.Text
        Get
            Return Me.ToString()
        End Get
        Set(value As String)
        End Set
    End Property
    <NoSerialize>
    Public Property TextStyle As MessageStyleEnum Implements ILogMessage.TextStyle
        Get
            If Me.Status = ActionStatus.Error Then
                Return MessageStyleEnum.Error
            Else
                Return MessageStyleEnum.Informative
            End If
        End Get
        Set(value As MessageStyleEnum)
        End Set
    End Property
    Public Function ActionDescription() As String
        Dim sb As New StringBuilder
        sb.Append(Me.ToString())
        ' Timing is left out when testing, so the output stays the same between runs. A duration
        ' of 3.14159 seconds appends " (3.1 s.)", and a finished action that did not end Correct
        ' also gets " - ERROR".
        If Me.IsFinished And Not CurrentDomain.IsTesting Then
            sb.Append(ExtensionesDeString.ReplaceNumeral(" (# s.)", Me.Duration.TotalSeconds.Round(1)))
            If Not Me.IsCompletedSuccefully Then sb.Append(" - ERROR")
        ElseIf Me.ExecutionStatus = ExecutionStatus.Executing Then
            sb.Append(" - EXECUTING")
        End If
        sb.AppendLine()
        ' Walks the planned SubActions rather than CalledActions. Each child's text is indented by
        ' one level, so nesting depth shows as indentation.
        For Each _action In Me.SubActions()
            sb.AppendLine(_action.ActionDescription().Tabulado())
        Next
        Return sb.ToString()
    End Function
    ''' <summary>
    ''' TextLog reads status, duration and error message from this action. An override can therefore
    ''' make the report describe a different action.
    ''' </summary>
    Public Overridable Function LogAction() As EngineAction
        Return Me
    End Function
    Public Function TextLog(engine As EngineContext,
                            Optional includeConsoleOutput As Boolean = True) As String
        Dim sb As New System.Text.StringBuilder()

        ' The report has underlined sections in this order: information, summary plus
        ' AdditionalLog, console output, and error when there is one.
        sb.AppendLineUnderlined(Language.Literals.InformationColon)
        sb.AppendLine($"{Language.Literals.AssemblyColon} { EntryAssembly.LongDescription}")
        sb.AppendLine($"{Language.Literals.ComputerNameColon} {Device.ComputerName}")
        sb.AppendLine($"{Language.Literals.ActionStatusColon} {Me.LogAction().Status.ToString()}")
        If Not CurrentDomain.IsTesting Then
            sb.AppendLine($"{Language.Literals.StartDateColon} {Me.Date.NeutralDate()}")
            sb.AppendLine($"{Language.Literals.CurrentDateColon} {DateTime.Now.NeutralDate()}")
            If Me.LogAction().IsFinished Then
                sb.AppendLine($"{String.Format(Language.Literals.DurationColonParameterS, Me.LogAction().Duration.TotalSeconds.Round(1))}")
                If Me.LogAction().ExceptionMessage IsNot Nothing Then
                    sb.AppendLine("ERROR: #".ReplaceNumeral(Me.LogAction().ExceptionMessage))
                End If
            End If
        End If
        sb.AppendLine()


        sb.AppendLineUnderlined($"{Language.Literals.SummaryColon}")
        sb.Append($"{Me.ActionDescription()}")
        sb.AppendLine()
        Me.AdditionalLog(sb, engine)
        sb.AppendLine()

        If includeConsoleOutput Then
            sb.AppendLineUnderlined($"{Language.Literals.ConsoleOutputColon}")
            ' Messages come from the whole called tree in date order. Each line of a multi-line
            ' message gets its own prefix, which is "**" instead of a timestamp when testing.
            For Each msg In Me.AllLogMessages
                For Each line In msg.Text.Lineas()
                    Dim tStr = If(CurrentDomain.IsTesting, "**", msg.Date.NeutralDate())
                    sb.AppendLine($"{tStr} | {line}")
                Next
            Next
        End If

        ' Uses this action's own Exception, not the one from LogAction, so the stack trace and the
        ' error line above can come from different actions.
        If Me.Exception IsNot Nothing Then
            sb.AppendLine()
            sb.AppendLineUnderlined($"{Language.Literals.ErrorColon}")
            sb.AppendLine(Me.Exception.FullStackTrace())
        End If

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Empty hook that subclasses can override to append text to the summary section.
    ''' </summary>
    Public Overridable Sub AdditionalLog(sb As System.Text.StringBuilder,
                                         engine As EngineContext)
    End Sub
    <NoSerialize>
    Public ReadOnly Property SydadexSqlInfo As String
        Get
            ' Ordered by request start date. The anonymous pair is projected straight back to its
            ' code, so only the text is joined.
            Return Me.AllSydadexSqlRequests.
            OrderBy(Function(req) req.StartDate).
            Select(Function(req) New With {.req = req, .code = req.SydadexSqlInfo}).
            Select(Function(a) a.code).JoinSpacedLines()
        End Get
    End Property
    <NoSerialize>
    Public ReadOnly Property SQL As String
        Get
            Return Me.AllExecutedSqlRequests.
            OrderBy(Function(req) req.StartDate).
            Select(Function(req) New With {.req = req, .code = req.Sql}).
            Select(Function(a) a.code).JoinSpacedLines()
        End Get
    End Property
    <NoSerialize>
    Public ReadOnly Property SqlInfo As String
        Get
            Return Me.AllExecutedSqlRequests.
            OrderBy(Function(req) req.StartDate).
            Select(Function(req) New With {.req = req, .code = req.SqlInfo}).
            Select(Function(a) a.code).JoinSpacedLines()
        End Get
    End Property
    <NoSerialize>
    Public ReadOnly Property AllSydadexSqlRequests As IEnumerable(Of SydadexSqlExecutionRequest)
        Get
            Return Me.AllActions.Select(Function(a) a.SydadexSqlRequests).SelectMany()
        End Get
    End Property
    <NoSerialize>
    Friend ReadOnly Property AllExecutedSqlRequests As IEnumerable(Of SqlExecutionRequest)
        Get
            ' Flattens the items of every Sydadex request in the tree and keeps only those with a
            ' StartDate, that is, items that began executing.
            Return Me.AllSydadexSqlRequests.Select(Function(req) req.Items).SelectMany().Where(Function(req) req.StartDate.HasValue)
        End Get
    End Property
    <NoSerialize>
    Public ReadOnly Property AllLogMessages As List(Of LogMessage)
        Get
            ' Merges the loggers of every action in the called tree into one list ordered by
            ' message date.
            Return Me.AllActions.Select(Function(a) a.Logger.Messages).SelectMany().OrderBy(Function(msg) msg.Date).ToList()
        End Get
    End Property
    <NoSerialize>
    Public Property SydadexSqlRequests As New List(Of SydadexSqlExecutionRequest)
    <NoSerialize>
    Public Property QueryName As String

    ''' <summary>
    ''' The overloads chain from string to request to execution, with engine.Connection as the
    ''' default data source.
    ''' </summary>
    Public Function ExecuteNonQuery(sydadexSql As String,
                                    engine As EngineContext) As Integer?
        Return Me.ExecuteNonQuery(engine.Connection, sydadexSql, engine)
    End Function
    Public Function ExecuteNonQuery(sqlRequest As SydadexSqlExecutionRequest,
                                    engine As EngineContext) As Integer?
        Return Me.ExecuteNonQuery(engine.Connection, sqlRequest, engine)
    End Function
    Public Function ExecuteNonQuery(ds As IDataSource,
                                    sydadexSql As String,
                                    engine As EngineContext) As Integer?
        Dim sqlRequest As New SydadexSqlExecutionRequest(sydadexSql, engine)
        Return Me.ExecuteNonQuery(ds, sqlRequest, engine)
    End Function
    Public Function ExecuteNonQuery(db As IDataSource,
                                    sqlRequest As SydadexSqlExecutionRequest,
                                    engine As EngineContext) As Integer?
        ' The request is recorded before it runs, so it is already part of the SQL text if
        ' execution throws.
        Me.SydadexSqlRequests.Add(sqlRequest)
        Me.Logger.WriteLine(New StartsSqlExecutionLogMessage)
        ' The request takes the QueryName of the last action on the engine stack. When that
        ' QueryName is null the request keeps its own name.
        sqlRequest.Name = ExtensionesDeObject_Sql.IfIsNull(engine?.Stack?.LastOrDefault()?.QueryName, sqlRequest.Name)
        Dim ret As Integer?
        Try
            ret = db.ExecuteNonQuery(sqlRequest)
        Catch ex As Exception
            ' Logs the SQL property, meaning every executed statement in the tree and not only
            ' this request, as an error and then rethrows.
            Me.Logger.WriteLine(SQL, MessageStyleEnum.Error)
            Throw
        End Try


        ' A null result means no count is available, so a plain "executed" message is logged
        ' instead of a number of affected records.
        If ret.HasValue Then
            Me.Logger.WriteLine(String.Format(Language.Literals.ParameterRecordsAffected, ret))
        Else
            Me.Logger.WriteLine($"{Language.Literals.Executed}")
        End If
        Return ret
    End Function
    Public Function ExecuteQuery(ds As IDataSource,
                                 sqlRequest As SydadexSqlExecutionRequest,
                                 engine As EngineContext) As DataTable
        Me.SydadexSqlRequests.Add(sqlRequest)
        Me.Logger.WriteLine(New StartsSqlExecutionLogMessage)
        sqlRequest.Name = ExtensionesDeObject_Sql.IfIsNull(engine?.Stack?.LastOrDefault()?.QueryName, sqlRequest.Name)
        Dim ret = ds.ExecuteQuery(sqlRequest)
        Me.Logger.WriteLine(String.Format(Language.Literals.ParameterRowsRead, sqlRequest.RecordsAffected))
        ' Reaching the row limit signals that the result may be cut off. With MaxRows 1000,
        ' reading 1000 rows logs the partial-results warning.
        If sqlRequest.RecordsAffected >= sqlRequest.MaxRows Then
            Me.Logger.WriteLine(Language.Literals.ShowingPartialResults, MessageStyleEnum.Important)
        End If
        Return ret
    End Function

    <NoSerialize>
    Public Property DbLogId As Long?

    <NoSerialize>
    Public Property RowCount As Long?

    Private _LogTable As LogTableInfo
    <NoSerialize>
    Public Property LogTable As LogTableInfo
        Get
            ' ShouldSaveLog false hides any table, even one assigned here. An unset table is
            ' inherited from Parent, whose getter applies the same rules up the chain.
            If Not Me.ShouldSaveLog Then
                Return Nothing
            ElseIf _LogTable Is Nothing Then
                Return Me.Parent?.LogTable
            Else
                Return _LogTable
            End If
        End Get
        Set(value As LogTableInfo)
            _LogTable = value
        End Set
    End Property
    <NoSerialize>
    Public Overridable ReadOnly Property ShouldSaveLog As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Sub SetChilds()
        ' Calls SubActions, which may run CreateActions. Assigning each child's Parent runs that
        ' child's setter, so links are set down the whole planned tree.
        For Each sub_action In Me.SubActions()
            sub_action.Parent = Me
        Next
    End Sub
    <NoSerialize>
    Public Property Parent As EngineAction
        Get
            Return _Parent
        End Get
        Set(value As EngineAction)
            _Parent = value
            ' Each assignment cascades to the sub-actions through SetChilds.
            Me.SetChilds()
        End Set
    End Property
    <NoSerialize>
    Public ReadOnly Property RootParent As EngineAction
        Get
            ' Follows Parent links up to the action that has none. It returns this action when
            ' there is no parent.
            If Me.Parent Is Nothing Then
                Return Me
            Else
                Return Me.Parent.RootParent
            End If
        End Get
    End Property
    Friend Overridable Sub DbLogStart(engine As EngineContext)
        ' Does nothing when LogTable is Nothing, for example when ShouldSaveLog is false and no
        ' ancestor has a table.
        Me.LogTable?.LogStart(Me)
    End Sub
    Friend Sub DbLogEnd()
        Me.LogTable?.LogEnd(Me, Me.Exception)
    End Sub

    ''' <summary>
    ''' Holds Date.MinValue until Date is assigned, and Duration measures from this value.
    ''' </summary>
    Private _StartExecutionDate As DateTime
    Private _EndExecutionDate As DateTime?
    Private _Parent As EngineAction
End Class
