' Previews one selected table or view: its source file in a text editor scrolled to the statement,
' and two grids that load the top rows or the recent load logs. Choosing a table sets CurrentFile,
' which loads the file text, then reruns the view logic and refreshes command availability. A grid
' loads only while its view is shown, and only if the table or the project datasource has changed
' since its last load; a per-grid field records the last table loaded. Column and row counts are
' copied from the visible grid after each view change or each "Actualizando" change, and
' ColumnsAndRowsChanged then reports them.
Imports System.ComponentModel
Imports System.IO
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel
Imports DorsaVel.Controls

Namespace View
Public Class TablePreviewInfoControl
    Inherits Control


    Public Shared ReadOnly ProjectProperty As DependencyProperty = DependencyProperty.Register(NameOf(Project), GetType(Proyecto), GetType(TablePreviewInfoControl))
    ''' <summary>
    ''' Registered under the name SelectedTable, so bindings use that name even though the field is
    ''' named SelectedItemProperty.
    ''' </summary>
    Public Shared ReadOnly SelectedItemProperty As DependencyProperty = DependencyProperty.Register(NameOf(SelectedTable), GetType(TableOrViewStatementInfo), GetType(TablePreviewInfoControl), New FrameworkPropertyMetadata(AddressOf OnSelectedTablePropertyChanged))
    ''' <summary>
    ''' Read-only from outside; only the selection callback sets it, and its callback loads the file
    ''' into the editor.
    ''' </summary>
    Private Shared ReadOnly CurrentFilePropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly(NameOf(CurrentFile), GetType(FileInfo), GetType(TablePreviewInfoControl), New FrameworkPropertyMetadata(AddressOf OnCurrentFilePropertyChanged))
    Public Shared ReadOnly CurrentFileProperty As DependencyProperty = CurrentFilePropertyKey.DependencyProperty

    ''' <summary>
    ''' The default Code view shows the file and loads neither grid.
    ''' </summary>
    Public Shared ReadOnly SelectedViewProperty As DependencyProperty = DependencyProperty.Register(NameOf(SelectedView), GetType(TablePreviewInfoControlViews), GetType(TablePreviewInfoControl), New FrameworkPropertyMetadata(TablePreviewInfoControlViews.Code, AddressOf OnSelectedViewPropertyChanged))

    ''' <summary>
    ''' Text copied from the grid of the visible view; Nothing while the Code view is shown.
    ''' CurrentRowsCount follows the same rule.
    ''' </summary>
    Private Shared ReadOnly CurrentColumnsCountPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly(NameOf(CurrentColumnsCount), GetType(String), GetType(TablePreviewInfoControl), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly CurrentColumnsCountProperty As DependencyProperty = CurrentColumnsCountPropertyKey.DependencyProperty

    Private Shared ReadOnly CurrentRowsCountPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly(NameOf(CurrentRowsCount), GetType(String), GetType(TablePreviewInfoControl), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly CurrentRowsCountProperty As DependencyProperty = CurrentRowsCountPropertyKey.DependencyProperty

    ''' <summary>
    ''' The default template comes from a resource dictionary in the TelviZo assembly, keyed by this
    ''' control's type.
    ''' </summary>
    Shared Sub New()
        ' Runs once for the type, before its first instance exists. If the dictionary has no entry
        ' under the type key, the indexer returns Nothing and no default template is set.
        Dim res = New ResourceDictionary With {
                        .Source = New Uri("pack://application:,,,/SydadexEtl;component/View/Themes/TablePreviewInfoControlTemplate.xaml", UriKind.Absolute)
                        }
        TemplateProperty.OverrideMetadata(GetType(TablePreviewInfoControl), New FrameworkPropertyMetadata(res(GetType(TablePreviewInfoControl))))
    End Sub

    Public Sub New()
    End Sub

#Region "Project"

    Public Property Project() As Proyecto
        Get
            Return GetValue(ProjectProperty)
        End Get
        Set(ByVal value As Proyecto)
            SetValue(ProjectProperty, value)
        End Set
    End Property


#End Region

#Region "SelectedTable"

    Public Property SelectedTable() As TableOrViewStatementInfo
        Get
            Return GetValue(SelectedItemProperty)
        End Get
        Set(ByVal value As TableOrViewStatementInfo)
            SetValue(SelectedItemProperty, value)
        End Set
    End Property


    ''' <summary>
    ''' CurrentFile is set first because its callback replaces the editor text; only then does
    ''' GoToLine move within the newly loaded file.
    ''' </summary>
    Private Shared Sub OnSelectedTablePropertyChanged(tpic As TablePreviewInfoControl, e As DependencyPropertyChangedEventArgs)
        If e.NewValue IsNot Nothing Then

            tpic.CurrentFile = View.MainViewModel.FileInfoFromItem(e.NewValue)
            Dim loc = View.MainViewModel.LocationFromItem(e.NewValue)
            If loc IsNot Nothing AndAlso tpic.TextEditor IsNot Nothing Then
                tpic.TextEditor.GoToLine(loc.LineNumber)
            End If
        Else
            tpic.CurrentFile = Nothing
        End If
        ' Rerun here so that a grid already on screen reloads for the new table and the counts
        ' follow it.
        tpic.OnSelectedViewChanged()
        tpic.ExecuteCommand.RaiseCanExecuteChanged()
    End Sub

#End Region

#Region "CurrentFile"

    Public Property CurrentFile() As IO.FileInfo
        Get
            Return GetValue(CurrentFileProperty)
        End Get
        Private Set(ByVal value As IO.FileInfo)
            SetValue(CurrentFilePropertyKey, value)
        End Set
    End Property

    Private Shared Sub OnCurrentFilePropertyChanged(tpic As TablePreviewInfoControl, e As DependencyPropertyChangedEventArgs)
        ' The text is replaced only when the editor exists and the file passes IsNotNullAndExists;
        ' otherwise the previous text stays.
        If tpic.TextEditor IsNot Nothing AndAlso tpic.CurrentFile.IsNotNullAndExists Then
            tpic.TextEditor.Text = tpic.CurrentFile.ReadAllText
            tpic.TextEditor.UpdateLayout()
        End If
        ' EditFileCommand is enabled only while CurrentFile is set, so its state is re-queried on
        ' every change.
        tpic.EditFileCommand.RaiseCanExecuteChanged()
    End Sub

#End Region

#Region "SelectedView"

    Public Property SelectedView() As TablePreviewInfoControlViews
        Get
            Return CType(GetValue(SelectedViewProperty), TablePreviewInfoControlViews)
        End Get
        Set(ByVal value As TablePreviewInfoControlViews)
            SetValue(SelectedViewProperty, value)
        End Set
    End Property

    Private Shared Sub OnSelectedViewPropertyChanged(tpic As TablePreviewInfoControl, e As DependencyPropertyChangedEventArgs)
        tpic.OnSelectedViewChanged()
    End Sub

#End Region

#Region "CurrentColumnsCount"

    Public Property CurrentColumnsCount() As String
        Get
            Return CType(GetValue(CurrentColumnsCountProperty), String)
        End Get
        Private Set(ByVal value As String)
            SetValue(CurrentColumnsCountPropertyKey, value)
        End Set
    End Property

#End Region

#Region "CurrentRowsCount"

    Public Property CurrentRowsCount() As String
        Get
            Return CType(GetValue(CurrentRowsCountProperty), String)
        End Get
        Private Set(ByVal value As String)
            SetValue(CurrentRowsCountPropertyKey, value)
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Each Comando takes an action and a can-execute test; the property callbacks call
    ''' RaiseCanExecuteChanged so that buttons re-evaluate these tests.
    ''' </summary>
    Public ReadOnly Property EditFileCommand As New Comando(Sub() ExtensionesDeTabla.AbrirEnEditor(Me, CurrentFile), Function() CurrentFile IsNot Nothing)
    ''' <summary>
    ''' Runs the selected table's default load procedure through the project; it is enabled only
    ''' while a table is selected.
    ''' </summary>
    Public ReadOnly Property ExecuteCommand As New Comando(Sub() Project.ExecuteInteractive(New ExecuteProcedureAction(SelectedTable.MainIdentifier.DefaultLoadProcedureName)), Function() SelectedTable IsNot Nothing)

    Private TextEditor As EditorSqlTelviZo
    Private WithEvents GridValues As ControlVerValoresTabla
    Private WithEvents GridLastsLoads As ControlVerValoresTabla

    ''' <summary>
    ''' The table each grid last loaded, passed ByRef to UpdateGrid so that later calls can skip a
    ''' reload.
    ''' </summary>
    Private _CurrentValuesTable As TableOrViewStatementInfo, _CurrentLastsLoadsTable As TableOrViewStatementInfo


    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
        TextEditor = Me.FindTemplateElement(Of EditorSqlTelviZo)("PART_TextEditor")
        GridValues = Me.FindTemplateElement(Of ControlVerValoresTabla)("PART_GridValues")
        GridLastsLoads = Me.FindTemplateElement(Of ControlVerValoresTabla)("PART_GridLastsLoads")
    End Sub

    ''' <summary>
    ''' Only the grid of the visible view is loaded; the Code view touches neither grid but still
    ''' clears the counts.
    ''' </summary>
    Private Sub OnSelectedViewChanged()
        If SelectedView = TablePreviewInfoControlViews.Values Then
            UpdateValuesIfNeeded()
        ElseIf SelectedView = TablePreviewInfoControlViews.LastsLoads Then
            UpdateLastsLoadsIfNeeded()
        End If
        RefreshColumnsAndRowsCount()
    End Sub

    Private Sub UpdateValuesIfNeeded()
        ' Limits the preview to 1000 rows. With no selection the SQL is Nothing and UpdateGrid
        ' clears the grid.
        UpdateGrid(GridValues, SelectedTable?.MainIdentifier.SelectTopSql(1000), _CurrentValuesTable)
    End Sub
    Private Sub UpdateLastsLoadsIfNeeded()
        UpdateGrid(GridLastsLoads, SelectedTable?.MainIdentifier.LastLogsSql, _CurrentLastsLoadsTable)
    End Sub
    ''' <summary>
    ''' Requires Project to be set. Example: table A is loaded in Values, the user opens LastsLoads
    ''' and comes back; the table and datasource still match, so no reload happens. A grid with no
    ''' EngineContext compares as Nothing, so a set datasource forces a load. If transpiling fails,
    ''' the grid shows no SQL but the table is still recorded, so it is not tried again until the
    ''' selection or datasource changes.
    ''' </summary>
    Private Sub UpdateGrid(grid As ControlVerValoresTabla, sydadexSql As String, ByRef currentDisplayTable As TableOrViewStatementInfo)
        If currentDisplayTable IsNot SelectedTable OrElse Project.Datasource IsNot grid.EngineContext?.Connection Then
            If SelectedTable Is Nothing Then
                grid.EngineContext = Nothing
                grid.SydadexSql = Nothing
            Else
                Try
                    grid.EngineContext = Project.CreateEngineContext
                    grid.SydadexSql = Project.Transpile(sydadexSql).JoinLines
                Catch ex As Exception
                    grid.SydadexSql = Nothing
                End Try
            End If
            grid.Actualizar()
            currentDisplayTable = SelectedTable
        End If
    End Sub

    ''' <summary>
    ''' The count refresh goes through the control's Dispatcher because it sets read-only dependency
    ''' properties, and those must be written on the control's own thread.
    ''' </summary>
    Private Sub OnGridPropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles GridValues.PropertyChanged, GridLastsLoads.PropertyChanged
        If e.PropertyName = "Actualizando" Then
#Disable Warning BC42105
            Dispatcher.Invoke(AddressOf RefreshColumnsAndRowsCount)
#Enable Warning BC42105
        End If
    End Sub

#Region "ColumnsAndRowsChanged"

    Public Event ColumnsAndRowsChanged As EventHandler
#End Region

    ''' <summary>
    ''' The event is raised on every refresh, even when the texts have not changed.
    ''' </summary>
    Private Sub RefreshColumnsAndRowsCount()
        If SelectedView = TablePreviewInfoControlViews.Values Then
            CurrentColumnsCount = GridValues.ColumnsText
            CurrentRowsCount = GridValues.RowsText
        ElseIf SelectedView = TablePreviewInfoControlViews.LastsLoads Then
            CurrentColumnsCount = GridLastsLoads.ColumnsText
            CurrentRowsCount = GridLastsLoads.RowsText
        Else
            CurrentColumnsCount = Nothing
            CurrentRowsCount = Nothing
        End If
        RaiseEvent ColumnsAndRowsChanged(Me, System.EventArgs.Empty)
    End Sub

End Class

End Namespace
