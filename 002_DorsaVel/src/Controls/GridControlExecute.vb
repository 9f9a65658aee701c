' Runs a query text against a data source on a background task and binds the resulting DataTable
' as the grid's ItemsSource. Connection, MaxRows and CronoSql supply the inputs, and setting
' EngineContext copies its connection and row limit into the first two. Actualizar reads these on
' the UI thread, builds a fresh EngineContext, runs Execute on a worker and sets IsUpdating around
' the run. When the row count reaches the limit, it warns that the results are partial.
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Common
Imports System.Windows
Imports System.Windows.Controls
Imports ValmeZo
Imports ValmeZo.Language
Imports Crono.Sql
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Namespace Controls
''' <summary>
''' Grid that runs CronoSql against Connection on a worker thread and shows the resulting DataTable.
''' It keeps no more than MaxRows, default 500000; zero or less means no limit.
''' </summary>
Public Class GridControlExecute
    Inherits GridControlFormatColumns
    Public Shared ReadOnly ConnectionProperty As DependencyProperty = DependencyProperty.Register("Connection", GetType(IDataSource), GetType(GridControlExecute))
    Public Shared ReadOnly MaxRowsProperty As DependencyProperty = DependencyProperty.Register("MaxRows", GetType(Integer), GetType(GridControlExecute), New PropertyMetadata(500000))
    Public Shared ReadOnly EngineContextProperty As DependencyProperty = DependencyProperty.Register("EngineContext", GetType(EngineContext), GetType(GridControlExecute), New FrameworkPropertyMetadata(AddressOf OnEngineContextChanged))
    Public Shared ReadOnly CronoSqlProperty As DependencyProperty = DependencyProperty.Register("CronoSql", GetType(String), GetType(GridControlExecute), New PropertyMetadata(String.Empty))
    Private Shared ReadOnly IsUpdatingPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly("IsUpdating", GetType(Boolean), GetType(GridControlExecute), New FrameworkPropertyMetadata(False))
    Public Shared ReadOnly IsUpdatingProperty As DependencyProperty = IsUpdatingPropertyKey.DependencyProperty
    Shared Sub New()
        ' Cells rather than rows are selected, and several can be selected at once.
        DataControlBase.SelectionModeProperty.OverrideMetadata(GetType(GridControlExecute), New FrameworkPropertyMetadata(MultiSelectMode.Cell))
        ' Each new ItemsSource drops the previously generated columns and generates fresh ones, so
        ' a query with a different shape does not keep stale columns.
        DataControlBase.AutoGenerateColumnsProperty.OverrideMetadata(GetType(GridControlExecute), New FrameworkPropertyMetadata(AutoGenerateColumnsMode.RemoveOld))
    End Sub

    Public Property Connection As IDataSource
        Get
            Return GetValue(ConnectionProperty)
        End Get
        Set
            SetValue(ConnectionProperty, Value)
        End Set
    End Property
    Public Property MaxRows As Integer
        Get
            Return GetValue(MaxRowsProperty)
        End Get
        Set
            SetValue(MaxRowsProperty, Value)
        End Set
    End Property
    Public Property EngineContext As EngineContext
        Get
            Return GetValue(EngineContextProperty)
        End Get
        Set
            SetValue(EngineContextProperty, Value)
        End Set
    End Property
    ''' <summary>
    ''' Only a non-null context is copied; setting EngineContext to Nothing leaves Connection and
    ''' MaxRows as they were.
    ''' </summary>
    Private Shared Sub OnEngineContextChanged(gc As GridControlExecute, e As DependencyPropertyChangedEventArgs)
        If gc.EngineContext IsNot Nothing Then
            gc.Connection = gc.EngineContext.Connection
            gc.MaxRows = gc.EngineContext.MaxRows.Value
        End If
    End Sub
    Public Property CronoSql As String
        Get
            Return GetValue(CronoSqlProperty)
        End Get
        Set
            SetValue(CronoSqlProperty, Value)
        End Set
    End Property
    Public Property IsUpdating As Boolean
        Get
            Return GetValue(IsUpdatingProperty)
        End Get
        Protected Set(value As Boolean)
            SetValue(IsUpdatingPropertyKey, value)
        End Set
    End Property
    ''' <summary>
    ''' Set at the end of each Actualizar run, and only read there to decide whether to show the
    ''' warning.
    ''' </summary>
    Private ResultadosParciales As Boolean = False

    Protected Overrides Function CreateDefaultView() As DataViewBase
        ' The view is read-only, and BestFitMaxRowCount caps how many rows
        ' GridControlFormatColumns measures when sizing a generated column.
        Return New CronoTableView With {.AllowEditing = False, .ShowDeveloperOptions = True, .BestFitMaxRowCount = 10000}
    End Function
    ''' <summary>
    ''' Any failure in parsing or execution is shown to the user and turned into Nothing, so callers
    ''' never see an exception and get an empty grid instead.
    ''' </summary>
    Private Shared Function Execute(engine As EngineContext, sql As String) As DataTable
        Try
            ' The parse options follow the connection's dialect, so the same query text is parsed
            ' for whichever source is attached.
            engine.ParseOptions = New ParseOptions With {.SqlDialect = engine.Connection.ActualDialect}
            Return engine.Connection.ExecuteQuery(New CronoSqlExecutionRequest(sql, engine) With {.Name = Literals.ShowValues})
        Catch ex As Exception
            UserInteraction.Box(ex)
            Return Nothing
        End Try
    End Function
    Public Async Function Actualizar() As Task
        If Connection IsNot Nothing Then
            IsUpdating = True
            Dim dt As DataTable
            ' A MaxRows of zero or less becomes an empty Integer?, which means no row limit; for
            ' example, MaxRows = 0 fetches every row.
            Dim engine As New EngineContext With {.Connection = Connection, .MaxRows = If(MaxRows > 0, MaxRows, New Integer?)}
            ' CronoSql is read here on the UI thread because a dependency property cannot be read
            ' from the worker thread inside Task.Run.
            Dim sql As String = CronoSql
            Await Task.Run(Sub() dt = Execute(engine, sql))
            ' The result counts as partial when it fills the limit exactly; for example, with
            ' MaxRows 500000, a result of 500000 rows is flagged and one of 499999 is not.
            ResultadosParciales = engine.MaxRows.HasValue AndAlso dt IsNot Nothing AndAlso dt.Rows.Count >= engine.MaxRows.Value
            ' Assigning the table triggers column generation, which is handled by
            ' GridControlFormatColumns.
            ItemsSource = dt
            ' IsUpdating is cleared before the warning box, so the grid already shows the rows
            ' while the user reads it.
            IsUpdating = False
            If ResultadosParciales Then
                UserInteraction.BoxWarning(Literals.ShowingPartialResults)
            End If
        End If
    End Function
End Class
End Namespace
