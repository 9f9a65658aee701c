' Shows an EtlReport in a dialog as a result table, a chart or a Gantt, or as its editable
' SydadexSQL source or transpiled SQL, switched through SelectedView. Switching to a result view
' runs the query only when no DataTable and no DataTableException are cached, so results are
' reused between views. Editing SydadexSQL raises a flag; leaving that view then validates the
' query and, when it is valid, clears the cached results and SQL so the next views rebuild them.
' ExecuteQuery runs the action asynchronously, stores its first table or its exception, and then
' refreshes the bindings.
Imports System.Windows
Imports DevExpress.Xpf.Grid
Imports DorsaVel
Imports DorsaVel.Paneles
Imports DevExpress.Xpf.Bars
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
Imports System.ComponentModel
Imports Sydadex.Gantts
Imports DevExpress.Xpf.Charts

Namespace View
Public Class PanelReport
    Inherits PanelBase


    ''' <summary>
    ''' Assigning the start view goes through the SelectedView setter; with nothing cached yet, a
    ''' Table or Gantt start view runs the first query here.
    ''' </summary>
    Private Sub PanelBase_Loaded(sender As Object, e As RoutedEventArgs)
        SelectedView = _StartView
        NotifySomePropertiesMightHaveChanged()
    End Sub

    ''' <summary>
    ''' Set only by the SydadexSQL setter and cleared after a successful validation, so it marks
    ''' edits that have not been validated yet.
    ''' </summary>
    Private SydadexSqlHasChanged As Boolean

    Private _SelectedView As PanelReportView
    Public Property SelectedView As PanelReportView
        Get
            Return _SelectedView
        End Get
        Set(value As PanelReportView)
            ' Leaving the SydadexSQL view with unsaved edits validates them first. If the query is
            ' invalid, the view stays on SydadexSQL so the user can correct it.
            If _SelectedView = PanelReportView.SydadexSQL AndAlso SydadexSqlHasChanged Then
                If IsSydadexSqlCorrect() Then
                    SydadexSqlHasChanged = False
                    DataTable = Nothing
                    DataTableException = Nothing
                    _Sql = Nothing
                Else
                    value = _SelectedView
                End If
            End If


            _SelectedView = value

            If value.IsIn({PanelReportView.Table,
                PanelReportView.Graph,
                PanelReportView.Gantt}) Then
                ' A cached exception also stops a rerun here, so a failed query is only retried
                ' through ExecuteQueryCommand or after a valid edit.
                If DataTable Is Nothing AndAlso DataTableException Is Nothing Then
                    ExecuteQuery()
                End If
            End If

        End Set
    End Property

    Private _SydadexSQL As String
    Public Property SydadexSQL As String
        Get
            Return _SydadexSQL
        End Get
        Set(value As String)
            _SydadexSQL = value
            SydadexSqlHasChanged = True
        End Set
    End Property

    Private _Sql As String
    Public ReadOnly Property SQL As String
        Get
            ' Transpiling happens on the first read while the Sql view is selected, and again after
            ' each valid edit. A failure becomes the commented stack trace, which is then shown as
            ' the SQL text instead of being thrown.
            If SelectedView = PanelReportView.Sql AndAlso _Sql.IsNullOrEmpty Then
                Try
                    Dim transpileDatas = SydadexSQL.ToStatements
                    _Sql = transpileDatas.Transpile(Nothing).JoinSpacedLines
                Catch ex As Exception
                    _Sql = ex.FullStackTrace.CommentSql
                End Try
            End If
            Return _Sql
        End Get
    End Property

    ''' <summary>
    ''' True only while no query is running and the last run left no exception.
    ''' </summary>
    Public ReadOnly Property ShowChartError As Boolean
        Get
            Return Not IsExecutingQuery AndAlso DataTableException Is Nothing
        End Get
    End Property

    Public ReadOnly Property VisualizationMode As EtlReportVisualizationMode
        Get
            Return EtlReport.VisualizationMode
        End Get
    End Property
    ''' <summary>
    ''' Matches the views whose selection can trigger ExecuteQuery in the SelectedView setter.
    ''' </summary>
    Public ReadOnly Property AllowReexecuteQuery As Boolean
        Get
            Return SelectedView.IsIn({PanelReportView.Table, PanelReportView.Graph, PanelReportView.Gantt})
        End Get
    End Property

    Private _DataTableException As Exception
    Public Property DataTableException As Exception
        Get
            Return _DataTableException
        End Get
        Set(value As Exception)
            _DataTableException = value
        End Set
    End Property

    Private _DataTable As DataTable
    Public Property DataTable As DataTable
        Get
            Return _DataTable
        End Get
        Set(value As DataTable)
            _DataTable = value
        End Set
    End Property

    Private _IsExecutingQuery As Boolean
    Public Property IsExecutingQuery As Boolean
        Get
            Return _IsExecutingQuery
        End Get
        Set(value As Boolean)
            _IsExecutingQuery = value
        End Set
    End Property

    Private _Project As Proyecto
    Public ReadOnly Property Project As Proyecto
        Get
            Return _Project
        End Get
    End Property

    Private _EtlReport As EtlReport
    Public ReadOnly Property EtlReport As EtlReport
        Get
            Return _EtlReport
        End Get

    End Property

    Private _ExecutionOptions As ProjectExecutionOptions
    Public ReadOnly Property ExecutionOptions As ProjectExecutionOptions
        Get
            Return _ExecutionOptions
        End Get
    End Property
    Private _StartView As PanelReportView
    Private Sub New(report As EtlReport, executionOptions As ProjectExecutionOptions, startView As PanelReportView)
        MyBase.New(report.Name)
        InitializeComponent()

        Me._StartView = startView
        ' Writes the backing field directly so that loading the report's query does not set
        ' SydadexSqlHasChanged.
        Me._SydadexSQL = report.SydadexSql
        Me._EtlReport = report
        Me._Project = executionOptions.Project
        Me._ExecutionOptions = executionOptions

        Me.MostrarBtnAceptar = False
        Me.MostrarBtnCancelar = False
        Me.StartSize = New Size(900, 560)
        ' ExecuteQuery casts DataContext back to Clon to run its background work, so this must
        ' stay a Clon.
        DataContext = New Clon(Me)

    End Sub


    Private _ShowExceptionCommand As New Comando(Sub(ex As Exception) PanelTexto.Show(ex.FullStackTrace, True))
    Public ReadOnly Property ShowExceptionCommand As Comando
        Get
            Return _ShowExceptionCommand
        End Get
    End Property

    Public Property ExecuteQueryCommand As New Comando(Sub() ExecuteQuery())

    Private Function IsSydadexSqlCorrect() As Boolean
        ' Validates the text as a statement against a fresh engine context from the execution
        ' options; an invalid result is shown to the user and returns False.
        Dim vr = Me.SydadexSQL.CheckIsValidSydadexSql(New SydadexSqlValidationOptions With {.SentenceType = SydadexSqlValidationType.Statement, .EngineContext = ExecutionOptions.CreateExecutionHandler.CreateEngineContext})
        If Not vr.IsValid Then
            UserInteraction.Box(vr)
            Return False
        Else
            Return True
        End If

    End Function
    Public Shared Sub Show(report As EtlReport, executionOptions As ProjectExecutionOptions)
        ' Gantt mode opens on the Gantt view; every other mode opens on the Table view.
        Dim startView = If(report.VisualizationMode = EtlReportVisualizationMode.Gantt, PanelReportView.Gantt, PanelReportView.Table)
        Dim p As New PanelReport(report, executionOptions, startView)
        p.ShowDialog()
    End Sub

    Private Sub GridControl_AutoGeneratingColumn(sender As Object, e As AutoGeneratingColumnEventArgs)
        Dim grid = DirectCast(sender, GridControl)
        e.Column.DarFormato(DirectCast(grid.ItemsSource, DataTable))
    End Sub

    ''' <summary>
    ''' Holds the action of the latest run, so a run that finishes after a newer one has started can
    ''' tell that it is stale.
    ''' </summary>
    Private CurrentExecutingAction As ExecuteTelviZoCodeAction

    Private Async Sub ExecuteQuery()
        ' If execution is not allowed, the method exits before any state changes, and the cached
        ' results stay as they were.
        If Not ExecutionOptions.CreateExecutionHandler.CheckAndNotifyCanExecute Then Exit Sub
        IsExecutingQuery = True
        _DataTable = Nothing
        DataTableException = Nothing
        Dim ex As Exception = Nothing
        Dim action As New ExecuteTelviZoCodeAction(SydadexSQL, ValmeZo.Language.Literals.Report, Me.Project.StrategiesFile) With {
            .Replacements = Me.Project.EntornoActivo?.Variables}
        CurrentExecutingAction = action

        Try
            ' Exceptions from the run are caught and kept in ex rather than thrown, because this
            ' is an Async Sub and the failure is shown through DataTableException.
            Await CType(DataContext, Clon).RunTask(Sub() ExecutionOptions.CreateExecutionHandler.CreateEngineContext.Execute(action))
        Catch ex3 As Exception
            ex = ex3
        End Try

        ' Only the latest run writes its results. For example, if run A is still awaiting when run
        ' B starts, A finds CurrentExecutingAction pointing to B and discards its own result.
        If CurrentExecutingAction Is action Then
            CurrentExecutingAction = Nothing
            DataTableException = ex
            ' Only the first table produced by the action is shown; with no tables, the DataTable
            ' stays Nothing.
            _DataTable = action.Tables?.FirstOrDefault
            IsExecutingQuery = False
            NotifySomePropertiesMightHaveChanged()
        End If
    End Sub

End Class
End Namespace
