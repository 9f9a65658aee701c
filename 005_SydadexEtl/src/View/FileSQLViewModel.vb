' Drives a SQL file editor tab. It runs the selected code, or a statistics query built from it, as
' an engine action on a background task, then publishes the action's result tables, generated SQL
' and status to bound properties and to the editor's result tabs. Execute and ShowStatistics both
' go through one private Execute, which starts, cancels or clears a run depending on
' RunningAction. A run is carried out by ExecuteAsync, which takes a code setter and a completion
' callback that share one ExecutionData object. Every started action is kept in ExecutedActions,
' and the last one drives Status, the status text and icon, the duration and the query history.
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
Imports DorsaVel
Imports DorsaVel.Controls
Imports DevExpress.Xpf.Core
Imports Alternet.Editor.Wpf
Imports System.IO
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports DorsaVel.Paneles

Namespace View
Public Class FileSQLViewModel
	Inherits FileViewModel

	''' <summary>
	''' Carries one run from start to completion: the code setter fills CodeToExecute and
	''' OriginalCode, ExecuteAsync stores the created action, and the completion callback reads all
	''' of them with the engine context the run used. OriginalCode differs from CodeToExecute only
	''' for statistics runs, where the executed text is a statistics query derived from the
	''' selection.
	''' </summary>
	Private Class ExecutionData
		Public Property CodeToExecute As String
		Public Property OriginalCode As String
		Public Property Action As ExecuteTelviZoCodeAction
		Public ReadOnly Property EngineContext As EngineContext

		Public Sub New(ByVal engine As EngineContext)
			_EngineContext = engine
		End Sub

		''' <summary>
		''' Lets the caller choose how the code is obtained; an exception from the setter reaches
		''' ExecuteAsync before any action exists.
		''' </summary>
		Public Sub FillCode(ByVal codeSetter As Action(Of ExecutionData))
			codeSetter(Me)
		End Sub

	End Class

	''' <summary>
	''' Row total over every result table, so two tables of 3 and 4 rows give ParameterRows with 7;
	''' zero rows, including no tables at all, shows " - ".
	''' </summary>
	Public ReadOnly Property NumRegistros As String
		Get
			Dim rowCount = GetRowCount()
			If rowCount = 1 Then
				Return Literals.OneRow
			ElseIf rowCount > 0 Then
				Return String.Format(Literals.ParameterRows, rowCount)
			Else
				Return " - "
			End If
		End Get
	End Property

	''' <summary>
	''' Empty when the editor shows every row, so it only appears once filtering or selection
	''' narrows the view; e.g. 7 rows in total with 1 visible gives ParameterVisible with 1, and 5
	''' visible gives ParameterVisibles with 5.
	''' </summary>
	Public ReadOnly Property NumRegistrosVisibles As String
		Get
			Dim visibleRowCount = FileEditorSQL.GetVisibleRowCount()
			If visibleRowCount = GetRowCount() Then
				Return String.Empty
			End If
			If visibleRowCount = 1 Then
				Return String.Format(Literals.ParameterVisible, visibleRowCount)
			Else
				Return String.Format(Literals.ParameterVisibles, visibleRowCount)
			End If
		End Get
	End Property

	''' <summary>
	''' Same shape as NumRegistros but summing columns across all tables, so two tables of 2 and 3
	''' columns read as 5.
	''' </summary>
	Public ReadOnly Property NumColumnas As String
		Get
			Dim columnCount = GetColumnCount()
			If columnCount = 1 Then
				Return Literals.OneColumn
			ElseIf columnCount > 0 Then
				Return String.Format(Literals.ParameterColumns, columnCount)
			Else
				Return " - "
			End If
		End Get
	End Property

	Public Function GetRowCount() As Integer
		Return Tables.Sum(Function(dt) dt.Rows.Count)
	End Function

	Public Function GetColumnCount() As Integer
		Return Tables.Sum(Function(dt) dt.Columns.Count)
	End Function

	''' <summary>
	''' A stored exception outranks the last action's status, so a failure shows Error whatever the
	''' action reports; with no action and no error the status is None.
	''' </summary>
	Public ReadOnly Property Status As ExecutionStatus
		Get
			If CurrentError IsNot Nothing Then Return ExecutionStatus.Error
			If LastAction IsNot Nothing Then Return LastAction.Status
			Return ExecutionStatus.None
		End Get
	End Property

	''' <summary>
	''' The most recent important log message of the last action, or Nothing when there is none or
	''' no action ran; a non-null value turns a Correct status into a warning in both text and icon.
	''' </summary>
	Public ReadOnly Property Warning As LogMessage
		Get
			Return LastAction?.AllLogMessages.LastOrDefault(Function(msg) msg.IsImportant)
		End Get
	End Property

	''' <summary>
	''' Builds the status text from Status and appends the environment name captured when the run
	''' started. For Correct it prefers the warning text, then the end time of the run, and falls
	''' back to the plain success literal when no end date is recorded.
	''' </summary>
	Private Function GetStatusText() As String
		Dim action = LastAction
		Dim envName = LastEnvironmentName
		Select Case Status
			Case ExecutionStatus.Executing
				Return $"{Literals.Executing} ({envName})"
			Case ExecutionStatus.Cancelling
				Return Literals.Cancelling
			Case ExecutionStatus.Error
				Return $"{Literals.AnErrorOccurredDuringQueryExecution} ({envName})"
			Case ExecutionStatus.Correct
				Dim warn = Warning
				If warn IsNot Nothing Then
					Return $"{warn.Text} ({envName})"
				ElseIf action.EndExecutionDate IsNot Nothing Then
					Return $"{Literals.QueryExecutedSuccessfullyAt} {action.EndExecutionDate.Value.ToLongTimeString()} ({envName})"
				Else
					Return $"{Literals.QueryExecutedSuccessfullyAt}"
				End If
			Case Else
				Return String.Empty
		End Select
	End Function

	''' <summary>
	''' Correct is split into check or warning images; every other non-None status uses the status's
	''' own 16-pixel image.
	''' </summary>
	Private Function GetStatusIcon() As ImageSource
		If Status = ExecutionStatus.None Then Return Nothing
		If Status = ExecutionStatus.Correct Then
			If Warning Is Nothing Then
				Return ImagenesEtl.Check
			Else
				Return ImagenesEtl.Warning
			End If
		End If
		Return Status.Image16
	End Function

	''' <summary>
	''' Hidden while the tab is selected unless a run is executing or cancelling, because the open
	''' tab already shows the status; with no status there is no icon.
	''' </summary>
	Public ReadOnly Property IconoEstadoTab As ImageSource
		Get
			If Status = ExecutionStatus.None OrElse (FileEditorSQL.IsSelected AndAlso Not {ExecutionStatus.Executing, ExecutionStatus.Cancelling}.Contains(Status)) Then Return Nothing
			Return GetStatusIcon()
		End Get
	End Property

	''' <summary>
	''' Re-read on every timer tick while running, so it shows the live duration of the last action.
	''' </summary>
	Public ReadOnly Property Duracion As String
		Get
			If LastAction Is Nothing Then Return "-"
			Return LastAction.Duration.ToDurationString()
		End Get
	End Property

	Public Property ShowTabs As Boolean
		Get
			Return _ShowTabs
		End Get
		Set(value As Boolean)
			_ShowTabs = value
			RaisePropertyChanged(NameOf(ShowTabs))
		End Set
	End Property
	Private _ShowTabs As Boolean

	Public Property SelectedTab As TabsResultItem
		Get
			Return _SelectedTab
		End Get
		Set(value As TabsResultItem)
			_SelectedTab = value
			RaisePropertyChanged(NameOf(SelectedTab))
		End Set
	End Property
	Private _SelectedTab As TabsResultItem

	Public Property SQL As String
		Get
			Return _SQL
		End Get
		Set(value As String)
			_SQL = value
			RaisePropertyChanged(NameOf(SQL))
		End Set
	End Property
	Private _SQL As String = String.Empty

	Public Property SydadexSQL As String
		Get
			Return _SydadexSQL
		End Get
		Set(value As String)
			_SydadexSQL = value
			RaisePropertyChanged(NameOf(SydadexSQL))
		End Set
	End Property
	Private _SydadexSQL As String = String.Empty

	''' <summary>
	''' The getter never returns Nothing: a cleared or failed run stores Nothing and reads back as
	''' an empty array, which keeps HasResult and the counts at zero instead of failing.
	''' </summary>
	Public Property Tables As IEnumerable(Of DataTable)
		Get
			If _Tables Is Nothing Then
				Return {}
			End If
			Return _Tables
		End Get
		Set(value As IEnumerable(Of DataTable))
			_Tables = value
		End Set
	End Property
	Private _Tables As IEnumerable(Of DataTable)

	Public ReadOnly Property HasResult As Boolean
		Get
			Return Tables.Count > 0
		End Get
	End Property

	''' <summary>
	''' The tab this view model was built with, passed to the base constructor and cast back to the
	''' SQL editor type.
	''' </summary>
	Public ReadOnly Property FileEditorSQL As FileEditorSQL
		Get
			Return DirectCast(_TabBase, FileEditorSQL)
		End Get
	End Property

	Public Sub New(ByVal view As FileEditorSQL, ByVal f As FileInfo, ByVal app As App)
		MyBase.New(view, f, app)
		' EjecutarCommand is enabled only with a project and an active environment, and is
		' re-evaluated when the active environment changes. ShowExecutingQueryCommand is enabled,
		' and through BindVisibility shown, only while the running action is executing.
		EjecutarCommand = New Comando(AddressOf Execute, AddressOf PuedeEjecutar)
		VerSqlComando = New Comando(AddressOf UpdateSQL)
		VerHistorialEjecucionCommand = New Comando(Literals.QueryHistory, Sub() PanelExecutionHistory.Show(AllSydadexSqlRequests()), Nothing)
		ShowExecutingQueryCommand = New Comando(Literals.ShowExecutingAction, Sub() RunningAction.ShowLog(), Function() RunningAction IsNot Nothing AndAlso RunningAction.Status = ExecutionStatus.Executing) With {.BindVisibility = True}
		' Ticks every 50 ms during a run; each tick only refreshes Duracion, and OnStatusChanged
		' stops the timer once the status leaves Executing.
		TimerEjecucion.Interval = New TimeSpan(0, 0, 0, 0, 50)
		CustomCommands = {VerHistorialEjecucionCommand, ShowExecutingQueryCommand}
		AddHandler TimerEjecucion.Tick, AddressOf ActualizarTiempoEjecucion
		AddHandler app.Proyecto.Entornos.EntornoActivoCambiado, AddressOf OnEntornoActivoCambiado

		' Both the tab and its inner editor get the key handler, so F5 and F6 are caught on either
		' element.
		AddHandler view.PreviewKeyDown, AddressOf OnEditorKeyDown
		AddHandler view.Editor.PreviewKeyDown, AddressOf OnEditorKeyDown
		AddHandler view.IsSelectedChanged, AddressOf OnEditorIsSelectedChanged

		AddHandler view.NumRegistrosVisiblesChanged, AddressOf OnEditorVisibleRowCountChanged
	End Sub

	''' <summary>
	''' F5 goes through Execute, so pressing it again during a run cancels it; F6 does the same for
	''' a statistics run. Marking the event handled stops the key from being routed further.
	''' </summary>
	Private Sub OnEditorKeyDown(sender As Object, e As KeyEventArgs)
		If e.Key = Key.F5 AndAlso PuedeEjecutar() Then
			Execute()
			e.Handled = True
		ElseIf e.Key = Key.F6 AndAlso PuedeEjecutar() Then
			ShowStatistics()
			e.Handled = True
		End If
	End Sub

	Private Sub OnEditorVisibleRowCountChanged(sender As Object, e As EventArgs)
		' El numero de filas visibles/seleccionadas puede haber cambiado
		RaisePropertyChanged(NameOf(NumRegistrosVisibles))
	End Sub

	Private Sub OnEntornoActivoCambiado(ByVal e As EntornoActivoCambiadoEventArgs)
		EjecutarCommand.RaiseCanExecuteChanged()
	End Sub

	''' <summary>
	''' Central refresh after a start, cancel, status change or completion: counts, icon, tab icon
	''' and text are recomputed from Status and the current Tables. It is reached from the action's
	''' StatusChanged event as well as from the UI code paths.
	''' </summary>
	Private Sub OnStatusChanged()
		RaisePropertyChanged(NameOf(Status))
		RaisePropertyChanged(NameOf(NumColumnas))
		RaisePropertyChanged(NameOf(NumRegistros))
		RaisePropertyChanged(NameOf(NumRegistrosVisibles))
		StatusIcon = DirectCast(GetStatusIcon(), BitmapImage)
		RaisePropertyChanged(NameOf(IconoEstadoTab))
		StatusText = GetStatusText()
		If TimerEjecucion.IsEnabled AndAlso Status <> ExecutionStatus.Executing Then
			' Se estaba ejecutando y se ha acabado o se ha cancelado
			TimerEjecucion.Stop()
		End If
	End Sub

	''' <summary>
	''' Refreshes only when the tab becomes selected, which is when IconoEstadoTab may switch to
	''' hidden.
	''' </summary>
	Private Sub OnEditorIsSelectedChanged(ByVal sender As Object, ByVal e As EventArgs)
		If _TabBase.IsSelected Then RaisePropertyChanged(NameOf(IconoEstadoTab))
	End Sub

	Private Sub ActualizarTiempoEjecucion(ByVal sender As Object, ByVal e As EventArgs)
		RaisePropertyChanged(NameOf(Duracion))
	End Sub

	''' <summary>
	''' Strategies are added to the parsed instructions unless the file is the project's strategies
	''' file itself; a file without FileInfo still gets them.
	''' </summary>
	Public Function TieneQueIncluirEstrategias() As Boolean
		Return FileInfo Is Nothing OrElse Not FileInfo.IsSameFile(Project.StrategiesFile)
	End Function

	''' <summary>
	''' Parses only the editor's selected code; UpdateSQL uses it to transpile without running.
	''' </summary>
	Public Function EvaluateInstrucciones() As IEnumerable(Of IStatement)
		Return Project.GetInstructions(FileEditorSQL.GetSelectedCode(), TieneQueIncluirEstrategias())
	End Function

	Public Sub Execute()
		Execute(Function() ExecuteAsync())
	End Sub

	Public Sub ShowStatistics()
		Execute(Function() ShowStatisticsAsync())
	End Sub

	''' <summary>
	''' Single entry point for both commands. With no running action it starts the task without
	''' awaiting it; the async method runs synchronously up to its first Await, so RunningAction and
	''' LastAction are already set when OnStatusChanged runs below. A press during execution
	''' requests cancellation, and a leftover RunningAction in any other status is just cleared, so
	''' the next press starts a new run.
	''' </summary>
	Private Sub Execute(ByVal taskGetter As Func(Of Task))
		If RunningAction Is Nothing Then
			taskGetter()
		ElseIf Status = ExecutionStatus.Executing Then
			RunningAction.Cancel()
		Else
			RunningAction = Nothing
		End If
		OnStatusChanged()
	End Sub

	''' <summary>
	''' Requires a project and an active environment; ExecuteAsync reads that environment's name and
	''' variables.
	''' </summary>
	Friend Function PuedeEjecutar() As Boolean
		Return Project IsNot Nothing AndAlso Project.Entornos.EntornoActivo IsNot Nothing
	End Function

	Private ReadOnly TimerEjecucion As New DispatcherTimer
	Public Property RunningAction As EngineAction

	Public ReadOnly Property LastAction As EngineAction
		Get
			Return ExecutedActions.LastOrDefault
		End Get
	End Property
	Public Property LastEnvironmentName As String
	''' <summary>
	''' Set only by a failed run and cleared at the start of the next one; while set it forces
	''' Status to Error.
	''' </summary>
	Private CurrentError As Exception
	''' <summary>
	''' Grows with every started action and is not trimmed here; its last entry is LastAction, and
	''' all entries feed the query history.
	''' </summary>
	Private ReadOnly ExecutedActions As New List(Of EngineAction)

	''' <summary>
	''' Completion callback of a normal run: each result table that still carries its Sydadex SQL
	''' gets a statistics tab with no precomputed statistics, holding the source table and the run's
	''' engine context.
	''' </summary>
	Private Sub AddStatisticsResultTabs(ByVal data As ExecutionData)
		If HasResult Then

			' A missing action yields an empty sequence. The tables the queries read (they keep
			' their SQL; a chart's table does not) are visited from last to first.
			For Each originalData As DataTable In (data?.Action?.Tables).EmptyIfNull().Reverse()
				If originalData?.SydadexSql() IsNot Nothing Then
					AddStatisticsTab(originalData.SydadexSql(), originalData, Nothing, data.EngineContext)
				End If
			Next
		End If
	End Sub

	Private Sub AddStatisticsTab(ByVal sydadexSqlText As String, ByVal originalData As DataTable, ByVal statistics As DataTable, ByVal engine As EngineContext)
		Dim stadisticsControl As New DataTableStatisticsControl With {
			.SydadexSql = sydadexSqlText,
			.EngineContext = engine,
			.Statistics = statistics,
			.SourceDataTable = originalData
		}
		' Statistics tabs are anchored to the Result tab when there are results and to the SQL tab
		' otherwise; the tab data is the source table, or the statistics table when no source is
		' given.
		Dim resultTab As TabsResultItem = If(HasResult, TabsResultItem.Result, TabsResultItem.SQL)
		FileEditorSQL.TabsResultado.AddCustomTab(Literals.Statistics, {originalData, statistics}.FirstNotNull(), stadisticsControl, resultTab, Recursos.BitmapImage("/Resources/img/16x16/document_pulse.png"))
	End Sub

	Private Sub GetSelectedCode(ByVal data As ExecutionData)
		data.CodeToExecute = GetSelectedCode()
		data.OriginalCode = data.CodeToExecute
	End Sub

	Private Function GetSelectedCode() As String
		Return CType(FileEditorSQL.GetSelectedCode(), String)
	End Function

	''' <summary>
	''' Keeps the selection as OriginalCode for the statistics tab while executing a statistics
	''' query derived from it; a parse failure here throws before an action is created and is shown
	''' as the run's error.
	''' </summary>
	Private Sub GetCodeForStatistics(ByVal data As ExecutionData)
		data.OriginalCode = GetSelectedCode()
		data.CodeToExecute = data.OriginalCode.ToQueryStatement().SelectStatisticsSql()
	End Sub

	''' <summary>
	''' Completion callback of a statistics run: the first returned table holds the statistics and
	''' becomes a selected statistics tab labelled with the original code. The Result tab is then
	''' hidden, overriding the visibility that ExecuteAsync set just before calling this.
	''' </summary>
	Private Sub OnCompleteStatisticsQuery(ByVal data As ExecutionData)
		If data.Action IsNot Nothing Then
			Dim table = data.Action.Tables.FirstOrDefault()
			If table IsNot Nothing Then
				AddStatisticsTab(data.OriginalCode, Nothing, table, data.EngineContext)
				SelectedTab = TabsResultItem.CreateFromData(table)
			End If
		End If
		FileEditorSQL.TabsResultado.SetTabVisibility(TabsResultItem.Result, False)
	End Sub

	' <summary>
	' Ejecuta un cambio de código, generando una vista de estadísticas al ejecutar las instrucciones
	' </summary>
	Public Async Function ExecuteAsync() As Task
		Await ExecuteAsync(AddressOf GetSelectedCode, AddressOf AddStatisticsResultTabs)
	End Function

	' <summary>
	' Ejecuta un cambio de código a partir de unos funcores
	' </summary>
	' <param name="codeSetter">Funcor que se utilizara para obtener el código a ejecutar</param>
	' <param name="onComplete">Funcor que se ejecutara una vez que se haya ejecutado el código</param>
	Private Async Function ExecuteAsync(ByVal codeSetter As Action(Of ExecutionData), ByVal onComplete As Action(Of ExecutionData)) As Task
		' Clears the previous run's error, messages and SQL texts before anything can fail, so
		' only this run's error is shown.
		CurrentError = Nothing
		FileEditorSQL.TabsResultado.ClearMessages()
		TimerEjecucion.Start()
		SQL = String.Empty
		SydadexSQL = String.Empty
		Dim engine = Project.CreateEngineContext()
		Dim data As New ExecutionData(engine)
		Try
			data.FillCode(codeSetter)
			Dim sqlSelected = data.CodeToExecute
			data.Action = New ExecuteTelviZoCodeAction(sqlSelected, Nombre, Project.StrategiesFile) With {.Replacements = Project.EntornoActivo?.Variables}
			' The action becomes LastAction before it runs; later checks compare against
			' LastAction to tell whether this run is still the current one.
			ExecutedActions.Add(data.Action)
			RunningAction = data.Action
			RaisePropertyChanged(NameOf(LastAction))
			SubscribeActionEvents(data.Action)
			LastEnvironmentName = Project.EntornoActivo.Name
			ShowTabs = True
			' A custom tab, such as a statistics tab, is swapped for Messages so the new run's
			' output is visible.
			If SelectedTab.IsCustom() Then
				SelectedTab = TabsResultItem.Messages
			End If
			' The action executes on a thread-pool thread, and the method resumes here after it
			' ends; meanwhile, message and status events arrive through the handlers subscribed
			' above.
			Await Task.Run(Sub() data.Action.Execute(engine))
		Catch ex As Exception
			' Errors are reported only when no action was created or this run is still the last
			' one, so an older run that ends after a newer one started cannot overwrite the newer
			' state.
			If data.Action Is Nothing OrElse LastAction Is data.Action Then
				SelectedTab = TabsResultItem.Messages
				CurrentError = ex
				FileEditorSQL.TabsResultado.WriteMessage(ex.Message, MessageStyleEnum.Error)
			End If
		Finally
			' Always unsubscribes this run's handlers. Results, SQL texts and tab choice are
			' published only for the current run, and the completion callback goes last so its tab
			' selection and visibility win.
			Dim action = data?.Action
			If action IsNot Nothing Then UnsubscribeActionEvents(action)
			If action Is Nothing OrElse LastAction Is action Then
				' With no action this stores Nothing, which Tables reads back as empty.
				Tables = action?.Tables
				FileEditorSQL.TabsResultado.Action = action
				ShowTabs = True
				SQL = action?.SqlInfo
				SydadexSQL = action?.SydadexSqlInfo
				RunningAction = Nothing
				OnStatusChanged()
				RaisePropertyChanged(NameOf(Duracion))
				RaisePropertyChanged(NameOf(LastAction))
				If HasResult Then
					SelectedTab = TabsResultItem.Result
				Else
					SelectedTab = TabsResultItem.Messages
				End If
				FileEditorSQL.TabsResultado.SetTabVisibility(TabsResultItem.Result, HasResult)
				CoreModule.Try(Sub() onComplete(data))
			End If
		End Try
	End Function

	Public Async Function ShowStatisticsAsync() As Task
		Await ExecuteAsync(AddressOf GetCodeForStatistics, AddressOf OnCompleteStatisticsQuery)
	End Function

	Private Sub SubscribeActionEvents(ByVal action As EngineAction)
		action.AddOnNewMessageHandler(AddressOf OnCurrentActionNewMessage)
		AddHandler action.StatusChanged, AddressOf OnCurrentActionStatusChanged
	End Sub

	Private Sub UnsubscribeActionEvents(ByVal action As EngineAction)
		action.RemoveOnNewMessageHandler(AddressOf OnCurrentActionNewMessage)
		RemoveHandler action.StatusChanged, AddressOf OnCurrentActionStatusChanged
	End Sub

	''' <summary>
	''' When a SQL execution starts, the generated SQL texts are refreshed from the last action, so
	''' the SQL tabs follow the run while it executes.
	''' </summary>
	Private Sub OnCurrentActionNewMessage(ByVal logMessage As LogMessage)
		' Every message of the run goes to the Messages tab as it comes.
		FileEditorSQL.TabsResultado.WriteMessage(logMessage.Text, logMessage.TextStyle)
		If TypeOf logMessage Is StartsSqlExecutionLogMessage Then
			SQL = LastAction?.SqlInfo
			SydadexSQL = LastAction?.SydadexSqlInfo
		End If
	End Sub

	''' <summary>
	''' The command refresh is posted through the tab's dispatcher so it runs on the UI thread even
	''' when the status changes on the execution thread.
	''' </summary>
	Private Sub OnCurrentActionStatusChanged(ByVal action As EngineAction, ByVal actionStatus As ExecutionStatus)
		OnStatusChanged()
		_TabBase.Dispatcher.BeginInvoke(Sub() ShowExecutingQueryCommand.RaiseCanExecuteChanged())
	End Sub

	Public Property EjecutarCommand As Comando

	Public Property VerSqlComando As Comando

	Public Property VerHistorialEjecucionCommand As Comando

	Public Property ShowExecutingQueryCommand As Comando

	''' <summary>
	''' Shows the SQL the selection would produce without executing it: each instruction's Sydadex
	''' SQL and its transpiled statements are joined with a GO separator, so statements A and B
	''' become A, CRLF, GO, CRLF, CRLF, B. On failure both texts are emptied and the error goes to
	''' Messages; the tabs are shown either way.
	''' </summary>
	Friend Sub UpdateSQL()
		FileEditorSQL.TabsResultado.ClearMessages()
		Try
			Dim context As EngineContext = Project.CreateEngineContext()
			Dim list = EvaluateInstrucciones().ToList()
			Dim sydadexSQLEnumerable = list.Select(Function(stm) stm.SydadexSql)
			Dim sqlEnumerable = list.SelectMany(Function(i) i.Transpile(context))
			Dim delimiter = vbCrLf & "GO" & vbCrLf & vbCrLf
			SydadexSQL = String.Join(delimiter, sydadexSQLEnumerable)
			SQL = String.Join(delimiter, sqlEnumerable)
			SelectedTab = TabsResultItem.SQL
		Catch ex As Exception
			SQL = String.Empty
			SydadexSQL = String.Empty
			FileEditorSQL.TabsResultado.WriteMessage(ex.Message, MessageStyleEnum.Error)
			SelectedTab = TabsResultItem.Messages
		End Try

		ShowTabs = True
	End Sub

	''' <summary>
	''' Copies the view model's modified flag to the editor source, writing only when the two
	''' differ.
	''' </summary>
	Protected Overrides Sub OnModified()
		MyBase.OnModified()
		If FileEditorSQL.Editor IsNot Nothing AndAlso FileEditorSQL.Editor.Source.Modified <> Modificado Then FileEditorSQL.Editor.Source.Modified = Modificado
	End Sub

	''' <summary>
	''' Keeps any cancellation from the base class and also blocks a close in AllSaved mode while a
	''' query is executing.
	''' </summary>
	Protected Overrides Sub OnTabPreviewClosing(ByVal sender As TabBase, ByVal e As TabClosingEventArgs)
		MyBase.OnTabPreviewClosing(sender, e)
		e.Cancel = e.Cancel OrElse (e.CloseMode = TabCloseMode.AllSaved AndAlso Status = ExecutionStatus.Executing)
	End Sub

	''' <summary>
	''' Detaches the handlers the constructor attached to the timer, the environments' change event,
	''' the tab and its editor.
	''' </summary>
	Public Overrides Sub ClearResources()
		MyBase.ClearResources()
		RemoveHandler TimerEjecucion.Tick, AddressOf ActualizarTiempoEjecucion
		RemoveHandler Project.Entornos.EntornoActivoCambiado, AddressOf OnEntornoActivoCambiado

		RemoveHandler FileEditorSQL.PreviewKeyDown, AddressOf OnEditorKeyDown
		RemoveHandler FileEditorSQL.Editor.PreviewKeyDown, AddressOf OnEditorKeyDown
		RemoveHandler FileEditorSQL.IsSelectedChanged, AddressOf OnEditorIsSelectedChanged

		RemoveHandler FileEditorSQL.NumRegistrosVisiblesChanged, AddressOf OnEditorVisibleRowCountChanged
	End Sub

	''' <summary>
	''' Flattens the Sydadex SQL requests of every executed action, drops null entries and returns a
	''' materialized list for the history panel.
	''' </summary>
	Public Function AllSydadexSqlRequests() As IEnumerable(Of SydadexSqlExecutionRequest)
		Return ExecutedActions.Select(Function(a) New With {a, .items = a.AllSydadexSqlRequests}).Select(Function(item) item.items).SelectMany().SkipNulls().ToList()
	End Function

End Class
End Namespace
