' Edits an EtlReport's name, SydadexSQL query and visualization settings in a dialog, with the
' model properties bound to the report through EstablecerViewModel. GraphOptions and GanttOptions
' are both kept while the dialog is open, so the user can switch modes freely, and only the one
' that fits the final mode is assigned to VisualizationOptions on save. CurrentColumns holds the
' aliases of the parsed query, refreshed whenever the view changes away from Definition and again
' on save. It is used to check that the columns the chart or Gantt needs exist. GuardarCambios
' checks the name, then the query, then the columns, before it calls the base save.
Imports System.Windows
Imports DevExpress.Xpf.Grid
Imports DorsaVel
Imports DorsaVel.Paneles
Imports DevExpress.Xpf.Bars
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql

Namespace View
Partial Public Class PanelReportProperties
    Inherits PanelBase

    Private _SelectedView As PanelReportPropertiesView
    Public Property SelectedView As PanelReportPropertiesView
        Get
            Return _SelectedView
        End Get
        Set(value As PanelReportPropertiesView)
            ' Leaving the Definition view parses the query without showing errors, so the option
            ' views can offer its column aliases; if parsing fails, CurrentColumns keeps its
            ' previous value.
            If value <> PanelReportPropertiesView.Definition Then
                ValidateColumns(False)
            End If
            _SelectedView = value
        End Set
    End Property

    Private _Name As String
    <ModelProperty>
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property

    Private _SydadexSql As String
    <ModelProperty>
    Public Property SydadexSql As String
        Get
            Return _SydadexSql
        End Get
        Set(value As String)
            _SydadexSql = value
        End Set
    End Property

    Private _VisualizationMode As EtlReportVisualizationMode
    <ModelProperty>
    Public Property VisualizationMode As EtlReportVisualizationMode
        Get
            Return _VisualizationMode
        End Get
        Set(value As EtlReportVisualizationMode)
            _VisualizationMode = value
        End Set
    End Property

    Private _VisualizationOptions As IEtlReportVisualizationOptions
    <ModelProperty>
    Public Property VisualizationOptions As IEtlReportVisualizationOptions
        Get
            Return _VisualizationOptions
        End Get
        Set(value As IEtlReportVisualizationOptions)
            _VisualizationOptions = value
        End Set
    End Property

    Private ReadOnly Report As EtlReport
    Private ReadOnly Project As Proyecto
    ''' <summary>
    ''' Set only by ValidateColumns; it stays Nothing until the first successful parse.
    ''' </summary>
    Private _CurrentColumns As IEnumerable(Of String)
    Public ReadOnly Property CurrentColumns As IEnumerable(Of String)
        Get
            Return _CurrentColumns
        End Get
    End Property

    ''' <summary>
    ''' A chart mode (bars, areas, lines, map, gauge): the report needs its dimension and indicator.
    ''' </summary>
    Private ReadOnly Property IsGraphVisualization As Boolean
        Get
            Return VisualizationMode <> EtlReportVisualizationMode.OnlyTable AndAlso VisualizationMode <> EtlReportVisualizationMode.Gantt
        End Get
    End Property

    Public Property GanttOptions As New GanttEtlOptions
    Public Property GraphOptions As New GraphEtlOptions
    Public Sub New(report As EtlReport, project As Proyecto)
        MyBase.New(ValmeZo.Language.Literals.Report)
        InitializeComponent()
        Me.Project = project
        Me.Report = report

        ' Only the options object whose type matches the report's stored options is replaced by
        ' its SydadexClone; the other one stays a new default instance.
        If TypeOf Me.Report.VisualizationOptions Is GraphEtlOptions Then
            Me.GraphOptions = CType(Me.Report.VisualizationOptions.SydadexClone, GraphEtlOptions)
        ElseIf TypeOf Me.Report.VisualizationOptions Is GanttEtlOptions Then
            Me.GanttOptions = CType(Me.Report.VisualizationOptions.SydadexClone, GanttEtlOptions)
        End If

        Me.StartSize = New Size(MinWidth, 475)
        Me.AcceptIconVisible = False
        Me.EstablecerViewModel(report, False)

    End Sub

    Public ReadOnly Property EditSydadexSqlCommand As New Comando(Sub() EditSydadexSql())

    Private Sub EditSydadexSql()
        Dim options As New PanelEditorSydadexSqlOptions
        options.SydadexSql = SydadexSql
        options.ValidateCodeType = PanelEditorSydadexSqlCodeTypes.Statement
        ' Replacements are Nothing when the project has no active environment.
        options.Replacements = Project.EntornoActivo?.Variables

        Dim hostParameters = Project.CreateEngineContext
        Dim value = PanelEditorSydadexSQL.Show(options, hostParameters)
        ' The query is only replaced when the editor result is accepted; a cancelled edit leaves
        ' SydadexSql unchanged.
        If value.IsAccepted Then
            SydadexSql = value.Value
        End If
    End Sub

    Private Function ValidateColumns(showError As Boolean) As Boolean
        Try
            Dim consulta = SydadexSql.ToSydadexConsulta
            ' Stores one entry per query column, taken from its alias.
            _CurrentColumns = consulta.Columns.Select(Function(c) c.Alias).ToList
            Return True
        Catch ex As Exception
            If showError Then
                UserInteraction.Box(ex)
            End If
            Return False
        End Try
    End Function

    Private Function CheckExistColumn(columnName As String, description As String)
        ' The description goes into the message in lower case, naming which chart parameter is
        ' missing.
        If columnName.IsNullOrEmpty Then
            UserInteraction.Box(ValmeZo.Language.Literals.YouMustSpecifyTheParameterColumnForTheChart, description.ToLowerInvariant)
            Return False
        End If

        ' The name is matched case-insensitively and only when columns are known. With
        ' CurrentColumns {"Region", "Total"}, "total" passes and "Amount" fails. With no columns
        ' known, any non-empty name passes.
        If CurrentColumns.EmptyIfNull.IsNotEmpty AndAlso Not CurrentColumns.ContainsInsensitive(columnName) Then
            UserInteraction.Box(String.Format(ValmeZo.Language.Literals.TheColumnParameterIsNotFoundTheQuery, columnName))
            Return False
        End If

        Return True
    End Function
    Public Overrides Function GuardarCambios() As Boolean
        If Name.IsNullOrEmpty Then
            UserInteraction.Box(ValmeZo.Language.Literals.TheNameMustBeSpecified)
            Return False
        End If
        ' Checks the query as a statement against the project's engine context, before any column
        ' lookup.
        Dim sydadexSqlChecked = SydadexSql.CheckIsValidSydadexSql(New SydadexSqlValidationOptions With {.SentenceType = SydadexSqlValidationType.Statement, .EngineContext = Project.CreateEngineContext})
        If Not sydadexSqlChecked.IsValid Then
            UserInteraction.Box(sydadexSqlChecked)
            Return False
        End If

        If VisualizationMode <> EtlReportVisualizationMode.OnlyTable Then

            ' OnlyTable needs no columns. Every other mode re-parses the query here, so the checks
            ' below compare against the saved text rather than stale aliases.
            If Not ValidateColumns(True) Then Return False

        End If

        If IsGraphVisualization Then
            If Not CheckExistColumn(GraphOptions.Dimension, ValmeZo.Language.Literals.Dimension) Then Return False
            If Not CheckExistColumn(GraphOptions.Indicator, ValmeZo.Language.Literals.Indicator) Then Return False
        End If

        If VisualizationMode = EtlReportVisualizationMode.Gantt Then
            If Not CheckExistColumn(GanttOptions.NameColumn, ValmeZo.Language.Literals.Name) Then Return False
            If Not CheckExistColumn(GanttOptions.StartDateColumn, ValmeZo.Language.Literals.StartDate) Then Return False
            If Not CheckExistColumn(GanttOptions.EndDateColumn, ValmeZo.Language.Literals.EndDate) Then Return False
        End If

        ' The graphs (bars, areas, lines), Map and Gauge share GraphOptions.
        Select Case VisualizationMode
            Case EtlReportVisualizationMode.Bars, EtlReportVisualizationMode.Areas, EtlReportVisualizationMode.Lines,
                EtlReportVisualizationMode.Map,
                EtlReportVisualizationMode.Gauge
                VisualizationOptions = GraphOptions
            Case EtlReportVisualizationMode.Gantt
                VisualizationOptions = GanttOptions
            Case EtlReportVisualizationMode.OnlyTable
                VisualizationOptions = Nothing
        End Select

        ' An empty title is stored as Nothing rather than as an empty string.
        If VisualizationOptions IsNot Nothing AndAlso VisualizationOptions.Title.IsNullOrEmpty Then
            VisualizationOptions.Title = Nothing
        End If

        Return MyBase.GuardarCambios()
    End Function
    Public Shared Function Show(report As EtlReport, project As Proyecto) As Boolean
        Dim p As New PanelReportProperties(report, project)
        Return p.ShowDialog()
    End Function

End Class
End Namespace
