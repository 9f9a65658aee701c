' Runs an engine action against an engine context and shows live progress for the action and all
' of its nested sub-actions. ActionViewModel wraps each action and builds a tree of child view
' models, which AllSubActions flattens into one list. Each view model copies status changes from
' its action's StatusChanged event. Ejecutar acts as a toggle: while a run is executing it cancels
' through the context; otherwise it starts a run on a task while a timer refreshes elapsed times.
' Status and the command guards depend on that state, and the shared Show/ShowDialog helpers open
' the panel.
Imports ValmeZo.Model
Imports DevExpress.Xpf.Ribbon
Imports Crono.Sql
Imports ValmeZo
Imports System.Text
Imports System.Windows
Imports System.Windows.Threading

Namespace Paneles
Public Partial Class PanelEjecucion

    ''' <summary>
    ''' When True, OnLoaded starts a run as soon as the panel has loaded.
    ''' </summary>
    Private _StartOnLoad As Boolean = False
    ''' <summary>
    ''' When True, Ejecutar closes the panel after a run ends, whether the run succeeded or threw.
    ''' </summary>
    Private _CloseOnFinish As Boolean = False
    Private ReadOnly EngineContext As EngineContext
    ''' <summary>
    ''' Set by Ejecutar when a run throws and cleared at the start of the next run; while it is set,
    ''' Status reports Error.
    ''' </summary>
    Private ExecutingException As Exception
    Private Log As StringBuilder

    Public ReadOnly Property Status As ExecutionStatus
        Get
            ' A caught exception overrides whatever status the root view model reports.
            If ExecutingException IsNot Nothing Then Return ExecutionStatus.Error
            Return Me.Action.Status
        End Get
    End Property

    Public ReadOnly Property ErrorMessage As String
        Get
            ' Joins the messages of every exception recorded on the wrapped action, one per line.
            ' An empty join becomes Nothing, and so does a missing action, because of the
            ' null-conditional chain; any other text is cut to 600 characters.
            Return Action?.Action?.AllExceptions().EmptyIfNull().
                Select(Function(ex) ex.Message).JoinLines().
                NullIfEmpty()?.TrimLength(600)
        End Get
    End Property

    Public Property StartOnLoad As Boolean
        Get
            Return _StartOnLoad
        End Get
        Set(ByVal value As Boolean)
            _StartOnLoad = value
        End Set
    End Property
    Public Property CloseOnFinish As Boolean
        Get
            Return _CloseOnFinish
        End Get
        Set(ByVal value As Boolean)
            _CloseOnFinish = value
        End Set
    End Property

    Public ReadOnly Property TimeElapsed As String
        Get
            ' A default StartDate means nothing has run yet. While there is no end date, the
            ' current time is used, so each timer tick shows a larger value.
            If Me.Action.StartDate = Nothing Then Return "-"
            Dim Fin = If(Me.Action.EndDate.IsNull, Date.Now, CDate(Me.Action.EndDate))
            Return $"{ValmeZo.Language.Literals.TimeElapsedColon} {Fin.Subtract(Me.Action.StartDate).ToDurationString}"
        End Get
    End Property
    Public ReadOnly Property StartDateString As String
        Get
            Return $"{ValmeZo.Language.Literals.StartDateColon} {Action.StartDate.ToLocalDateTimeString()}"
        End Get
    End Property

    Public ReadOnly Property ActionsHierarchy As IEnumerable(Of ActionViewModel)
        Get
            ' A flat list with the root first, followed by its descendants in tree order.
            Return Action.AllSubActions()
        End Get
    End Property

    Public ReadOnly Property Action As ActionViewModel
    Public Sub New(ByVal action As EngineAction, ByVal engine As EngineContext)
        MyBase.New(ValmeZo.Language.Literals.Actions)

        InitializeComponent()
        EngineContext = engine
        Me.Action = New ActionViewModel(action)
        Me.StartSize = New Size(650, 550)
        ' ActualizarDuracion and Ejecutar cast DataContext back to Clon, so it must stay the Clon
        ' wrapping this panel.
        Me.DataContext = New Clon(Me)
        BtnAceptarSoloCierra = True : MostrarBtnCancelar = False
    End Sub

    Public Sub OnLoaded() Handles Me.Loaded
        If Me.StartOnLoad Then Me.Ejecutar()
    End Sub

    Public Shared Function ShowDialog(ByVal cronoSql As String, ByVal engine As EngineContext) As ExecutionStatus
        ' Plain SQL text is wrapped in an ExecuteNonQueryAction before the panel is shown.
        Return ShowDialog(New ExecuteNonQueryAction(cronoSql), engine)
    End Function

    Public Shared Function ShowDialog(ByVal action As EngineAction, ByVal engine As EngineContext) As ExecutionStatus
        Dim panel = New PanelEjecucion(action, engine)
        VentanaBase.MostrarVentana(panel)
        ' Status is read after MostrarVentana returns, so a run that threw yields Error.
        Return panel.Status
    End Function

    Public Shared Sub Show(ByVal file As IO.FileInfo)
        Dim Action As EngineAction = Nothing
        ' A deserialization failure is rethrown as a CronoException that carries the file name; a
        ' Nothing result is reported with the same message.
        Try : Action = file.CronoDeserialize(Of EngineAction)()
        Catch ex As Exception
            Throw New CronoException(String.Format(ValmeZo.Language.Literals.CouldNotOpenJobColonParameter, file.Name), ex, False)
        End Try
        If Action Is Nothing Then Throw New CronoException(String.Format(ValmeZo.Language.Literals.CouldNotOpenJobColonParameter, file.Name))

        ' The engine context comes from the directory that holds the file.
        Show(Action, file.Directory.EngineContext)
    End Sub

    Public Shared Sub Show(ByVal action As EngineAction, ByVal engineContext As EngineContext)
        VentanaBase.MostrarVentanaNoModal(New PanelEjecucion(action, engineContext))
    End Sub

    Public ReadOnly Property ShowLogCommand As New Comando(AddressOf ShowLog, Function() Me.Status <> ExecutionStatus.Waiting)
    ''' <summary>
    ''' Execute stays enabled during a run because the same command cancels it. The property editors
    ''' are available only before any run, and the log only once a run has started.
    ''' </summary>
    Public ReadOnly Property ExecuteCommand As New Comando(AddressOf Ejecutar, Function() {ExecutionStatus.Waiting, ExecutionStatus.Executing}.Contains(Me.Status))
    Public ReadOnly Property OpenEnginePropertiesCommand As New Comando(AddressOf OpenEngineProperties, Function() Me.Status = ExecutionStatus.Waiting)
    Public ReadOnly Property OpenActionPropertiesCommand As New Comando(AddressOf OpenActionProperties, Function() Me.Status = ExecutionStatus.Waiting)

    Private Sub OpenEngineProperties()
        PanelFolderProperties.Show(EngineContext)
    End Sub

    Private Sub OpenActionProperties()
        Dim EditorFailedMessage = ValmeZo.Language.Literals.ThisActionDoesNotContainAnyPropertyThatCouldBeModified
        Dim EngineAction As EngineAction = Nothing
        ' Actions whose type has a SerializationType are edited directly. For an
        ' ExecuteTelviZoCodeAction, its code is deserialized into an action, edited, and the
        ' serialized edit is written back. Any other action only gets a message.
        If Action?.Action?.GetType.SerializationType IsNot Nothing Then
            If PanelEditValue.Show(Action?.Action, EngineContext) Then Me.UpdateAction()
        ElseIf TypeOf Action.Action Is ExecuteTelviZoCodeAction Then
            Dim Etl = CType(Action.Action, ExecuteTelviZoCodeAction)
            EngineAction = Etl.Code.ToString.TryCronoDeserialize(Of EngineAction)()
            If EngineAction?.GetType.SerializationType IsNot Nothing Then
                If PanelEditValue.Show(EngineAction, EngineContext) Then
                    Etl.ChangeSydadexSql(EngineAction.CronoSerialize)
                    UpdateAction()
                End If
            Else
                UserInteraction.Box(EditorFailedMessage)
            End If
        Else
            UserInteraction.Box(EditorFailedMessage)
        End If
    End Sub

    Private Sub UpdateAction()
        ' Edits can change the sub-actions, so the child view models are rebuilt.
        ' RaisePropertyChanged(Nothing) then refreshes every binding on the root.
        Me.Action.UpdateSubActions()
        Me.Action.RaisePropertyChanged(Nothing)
        Me.NotifySomePropertiesMightHaveChanged()
    End Sub

    Private Sub ShowLog()
        PanelActionLog.Show(Me.Action.Action)
    End Sub
    Private Sub ActualizarDuracion(ByVal sender As Object, ByVal e As EventArgs)
        ' Runs on each timer tick. It refreshes the shared elapsed time and the Duration of the
        ' executing rows only; finished rows refresh themselves through their Status setter.
        CType(DataContext, Clon).NotifyPropertyChanged("TimeElapsed")
        Call (From action In Me.Action.AllSubActions() Where action.Status = ExecutionStatus.Executing).ToList.ForEach(Sub(action) action.RaisePropertyChanged(NameOf(ActionViewModel.Duration)))
    End Sub

    Private Async Sub Ejecutar()
        If Me.Status = ExecutionStatus.Executing Then
            EngineContext.Cancel()
        Else
            ExecutingException = Nothing
            Dim Timer = New DispatcherTimer()
            ' 50 ms, which gives about twenty refreshes per second.
            Timer.Interval = New TimeSpan(0, 0, 0, 0, 50)
            AddHandler Timer.Tick, AddressOf ActualizarDuracion
            Dim LogText = New StringBuilder()
            Timer.Start()
            Try
                ' The action runs on a task. The Await resumes on the UI thread, so the steps that
                ' follow may touch the panel.
                Await CType(DataContext, Clon).RunTask(Sub() Me.Action.Execute(EngineContext))
            Catch ex As Exception
                ExecutingException = ex
                ' Full stack traces are logged only for unexpected exception types in development
                ' builds; everywhere else only the message is logged.
                If TypeOf ex IsNot CronoException AndAlso EntryAssembly.IsDevelopment Then
                    LogText.AppendLine(ex.FullStackTrace())
                Else
                    LogText.AppendLine(ex.Message)
                End If
            End Try
            ' Because the catch swallows the exception, the timer is stopped and unhooked after
            ' both success and failure.
            Timer.Stop()
            RemoveHandler Timer.Tick, AddressOf ActualizarDuracion
            Me.Log = LogText
            Me.NotifySomePropertiesMightHaveChanged()
            If Me.CloseOnFinish Then Me.Close()
        End If
    End Sub

End Class

Public Class ActionViewModel
    Inherits NotifyPropertyChanged

    Public ReadOnly Property Duration As Double?
        Get
            ' Nothing while the action is waiting, so an action that has not run shows no
            ' duration.
            If Status <> ExecutionStatus.Waiting Then Return Me.Action.Duration.TotalSeconds
            Return Nothing
        End Get
    End Property

    Private _Status As ExecutionStatus = ExecutionStatus.Waiting
    Public Property Status As ExecutionStatus
        Get
            Return _Status
        End Get
        Set
            _Status = Value
            RaisePropertyChanged(NameOf(Status))
            ' Duration depends on Status, so both notifications are raised together.
            RaisePropertyChanged(NameOf(Duration))
        End Set
    End Property
    Public ReadOnly Property Name As String
        Get
            ' Three spaces for each level of depth; for example, a grandchild at level 2 gets six
            ' leading spaces.
            Dim prefix = New String(" "c, HierarchyLevel * 3)
            Return $"{prefix}{Action}"
        End Get
    End Property
    Public ReadOnly Property StartDate As Date
        Get
            Return Me.Action.StartExecutionDate
        End Get
    End Property

    Public ReadOnly Property EndDate As Date?
        Get
            Return Me.Action.EndExecutionDate
        End Get
    End Property

    Private SubActions As IEnumerable(Of ActionViewModel)
    Private HierarchyLevel As Integer

    ''' <summary>
    ''' WithEvents lets OnActionStatusChanged receive this action's StatusChanged event.
    ''' </summary>
    Friend WithEvents Action As EngineAction
    Private Sub New(ByVal engineAction As EngineAction, ByVal level As Integer)
        Me.Action = engineAction
        Me.Status = engineAction.ExecutionStatus
        Me.HierarchyLevel = level
        Me.UpdateSubActions()
    End Sub

    Friend Sub UpdateSubActions()
        Me.Action.ForgetSubActions()
        ' Children are created one level deeper, and each child's constructor builds its own
        ' children, so the whole tree is rebuilt recursively.
        Me.SubActions = (From sa In Action.SubActions Select New ActionViewModel(sa, Me.HierarchyLevel + 1)).ToList
    End Sub

    Public Sub New(ByVal engineAction As EngineAction)
        Me.New(engineAction, 0)
    End Sub
    Public Sub Execute(ByVal engineContext As EngineContext)
        engineContext.Execute(Me.Action)
    End Sub

    Private Sub OnActionStatusChanged(ByVal action As EngineAction, ByVal status As ExecutionStatus) Handles Action.StatusChanged
        ' Going through the Status setter raises the Status and Duration notifications for the
        ' bound row.
        Me.Status = status
    End Sub

    Public Function AllSubActions() As IEnumerable(Of ActionViewModel)
        ' Pre-order traversal. For a root with children A (which has child A1) and B, the result
        ' is root, A, A1, B.
        Return {Me}.Concat(Me.SubActions.SelectMany(Function(sa) sa.AllSubActions()))
    End Function
End Class
End Namespace
