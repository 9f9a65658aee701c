' Displays an ETL report's query result as a DevExpress 2D chart, using a control template loaded
' from a XAML resource. Changing EtlReport or DataTable marks the chart as needing an update and
' calls BuildChart, which does nothing until the template has supplied PART_ChartControl.
' OnApplyTemplate calls BuildChart again, so a report set before templating is still drawn.
' BuildChart first validates through CheckBuildProperties, which writes ErrorMessage, and draws a
' series only when that message is empty.
Imports System.ComponentModel
Imports System.Windows
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
Imports DorsaVel
Imports DevExpress.Xpf.Charts

Namespace View
Public Class EtlReportChartControl
    Inherits System.Windows.Controls.Control

    ''' <summary>
    ''' Runs once for the type before any instance exists. It takes the resource keyed by this type
    ''' from the dictionary and makes it the default Template of every instance, so the XAML must
    ''' hold that key.
    ''' </summary>
    Shared Sub New()
        Dim dic = New ResourceDictionary With {
            .Source = New Uri("pack://application:,,,/SydadexEtl;component/View/Themes/EtlReportChartControlTemplate.xaml", UriKind.Absolute)
        }

        TemplateProperty.OverrideMetadata(
            GetType(EtlReportChartControl),
            New FrameworkPropertyMetadata(dic(GetType(EtlReportChartControl))))
    End Sub

    Public Shared ReadOnly EtlReportProperty As _
        DependencyProperty = DependencyProperty.Register("EtlReport", GetType(EtlReport), GetType(EtlReportChartControl), New FrameworkPropertyMetadata(AddressOf OnEtlReportPropertyChanged))
    Public Property EtlReport As EtlReport
        Get
            Return GetValue(EtlReportProperty)
        End Get
        Set(value As EtlReport)
            SetValue(EtlReportProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Both property callbacks set NeedToUpdate before calling BuildChart; without it BuildChart
    ''' returns at once.
    ''' </summary>
    Private Shared Sub OnEtlReportPropertyChanged(erc As EtlReportChartControl, e As DependencyPropertyChangedEventArgs)
        erc.NeedToUpdate = True
        erc.BuildChart()
    End Sub

    Public Shared ReadOnly DataTableProperty As _
        DependencyProperty = DependencyProperty.Register("DataTable", GetType(DataTable), GetType(EtlReportChartControl), New FrameworkPropertyMetadata(AddressOf OnDataTablePropertyChanged))
    Public Property DataTable As DataTable
        Get
            Return GetValue(DataTableProperty)
        End Get
        Set(value As DataTable)
            SetValue(DataTableProperty, value)
        End Set
    End Property
    Private Shared Sub OnDataTablePropertyChanged(erc As EtlReportChartControl, e As DependencyPropertyChangedEventArgs)
        erc.NeedToUpdate = True
        erc.BuildChart()
    End Sub

    ''' <summary>
    ''' ShowError has no change callback, so setting it never triggers a rebuild.
    ''' </summary>
    Public Shared ReadOnly ShowErrorProperty As _
        DependencyProperty = DependencyProperty.Register("ShowError", GetType(Boolean), GetType(EtlReportChartControl))
    Public Property ShowError As Boolean
        Get
            Return GetValue(ShowErrorProperty)
        End Get
        Set(value As Boolean)
            SetValue(ShowErrorProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Callers can read and bind ErrorMessage but cannot write it, because the setter goes through
    ''' the private key. Nothing means the last build passed validation and did not throw.
    ''' </summary>
    Private Shared ReadOnly ErrorMessagePropertyKey As DependencyPropertyKey =
        DependencyProperty.RegisterReadOnly("ErrorMessage", GetType(String), GetType(EtlReportChartControl), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly ErrorMessageProperty As DependencyProperty = ErrorMessagePropertyKey.DependencyProperty
    Public Property ErrorMessage As String
        Get
            Return GetValue(ErrorMessageProperty)
        End Get
        Private Set(value As String)
            SetValue(ErrorMessagePropertyKey, value)
        End Set
    End Property

    ''' <summary>
    ''' Set by either property callback and cleared after every build attempt, failed ones included.
    ''' A failed build is therefore not retried until a property changes again.
    ''' </summary>
    Private NeedToUpdate As Boolean

    Private Chart As ChartControl

    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
        Chart = ExtensionesDeControl.FindTemplateElement(Of ChartControl)(Me, "PART_ChartControl")
        BuildChart()
    End Sub

    ''' <summary>
    ''' Rebuilds only when the chart is marked dirty and the template part exists. It validates
    ''' first, clears the old content, and then adds a single series, the title, the axes and the
    ''' data source in that order.
    ''' </summary>
    Public Sub BuildChart()
        If NeedToUpdate AndAlso Chart IsNot Nothing Then
            CheckBuildProperties()

            Try
                ' BeginInit is paired with EndInit in Finally, so the batch is always closed even
                ' when a step throws.
                Chart.BeginInit()
                ' Old titles, series and data are cleared before the error check, so a report that
                ' fails validation leaves an empty chart rather than the previous one.
                Chart.Titles.Clear()
                XYDiagram.Series.Clear()
                Chart.DataSource = Nothing

                If ErrorMessage.IsNullOrEmpty Then
                    Dim graphSerie As Series
                    ' Areas gives an area series and Lines a line series; any other mode falls
                    ' through to side-by-side bars.
                    If EtlReport.VisualizationMode = EtlReportVisualizationMode.Areas Then
                        graphSerie = New AreaSeries2D
                    ElseIf EtlReport.VisualizationMode = EtlReportVisualizationMode.Lines Then
                        graphSerie = New LineSeries2D
                    Else
                        graphSerie = New BarSideBySideSeries2D
                    End If
                    ' The Dimension column supplies the X arguments and the Indicator column the Y
                    ' values. CheckBuildProperties has already confirmed both are non-empty names
                    ' of DataTable columns.
                    graphSerie.ArgumentDataMember = GraphOptions.Dimension
                    graphSerie.ValueDataMember = GraphOptions.Indicator
                    XYDiagram.Series.Add(graphSerie)

                    ' The options' Title is preferred and the report Name is the fallback. No
                    ' title is added when neither yields text.
                    Dim title = ValmeZo.ExtensionesDeEnumerable.FirstNotNull({EtlReport.VisualizationOptions.Title.NullIfEmpty, EtlReport.Name})
                    If Not title.IsNullOrEmpty Then
                        Chart.Titles.Add(New Title With {.Content = title, .HorizontalAlignment = HorizontalAlignment.Center})
                    End If

                    ' Each axis title is its column name passed through UndoCamelCase.
                    XYDiagram.AxisX = New AxisX2D With {.Title = New AxisTitle With {.Content = UndoCamelCase(graphSerie.ArgumentDataMember)}}
                    XYDiagram.AxisY = New AxisY2D With {.Title = New AxisTitle With {.Content = UndoCamelCase(graphSerie.ValueDataMember)}}

                    ' The data source is attached last, after the series mappings and axes exist.
                    Chart.DataSource = DataTable
                End If
            Catch ex As Exception
                ex.ExcepcionSilenciosa
                ' Any exception during building is turned into ErrorMessage instead of escaping
                ' from the property setter that triggered the build.
                ErrorMessage = ex.Message
            Finally
                Chart.EndInit()
            End Try

            NeedToUpdate = False
        End If
    End Sub

    ''' <summary>
    ''' This is an unchecked cast, so it is called only after CheckBuildProperties has found
    ''' GraphEtlOptions.
    ''' </summary>
    Private Function GraphOptions() As GraphEtlOptions
        Return DirectCast(EtlReport.VisualizationOptions, GraphEtlOptions)
    End Function

    ''' <summary>
    ''' Assumes the template's chart has an XYDiagram2D. Any other diagram throws inside
    ''' BuildChart's Try and ends up in ErrorMessage.
    ''' </summary>
    Private Function XYDiagram() As XYDiagram2D
        Return DirectCast(Chart.Diagram, XYDiagram2D)
    End Function

    ''' <summary>
    ''' Runs the checks in a fixed order and stops at the first failure, so ErrorMessage names one
    ''' problem: missing options, wrong options type, no table, then Dimension, then Indicator. If
    ''' every check passes it stores Nothing, which clears an earlier error. Example: Dimension
    ''' "Month" absent from the table gives TheColumnParameterIsNotFoundTheQuery formatted with
    ''' "Month".
    ''' </summary>
    Private Sub CheckBuildProperties()
        Dim serror As String = Nothing
        ' The null-conditional also covers EtlReport itself being Nothing.
        If EtlReport?.VisualizationOptions Is Nothing Then
            serror = Literals.TheReportVisualizationOptionsHasNotBeenSpecified
        ElseIf TypeOf EtlReport.VisualizationOptions IsNot GraphEtlOptions Then
            serror = String.Format(Literals.ReportOptionsOfTypeParameterBetweenQuotesWasExpectedButGotOptionsOfTypeParameterBetweenQuotes, "GraphEtlOptions", DirectCast(EtlReport.VisualizationOptions, Object).GetType.Name)
        ElseIf DataTable Is Nothing Then
            ' Only a missing table is rejected; a table with the right columns and no rows passes.
            serror = Literals.ThereIsNotEnoughDataToRepresentAChart
        Else
            Dim gro = DirectCast(EtlReport.VisualizationOptions, GraphEtlOptions)
            If gro.Dimension.IsNullOrEmpty Then
                serror = String.Format(Literals.YouMustSpecifyTheParameterColumnForTheChart, Literals.Dimension.ToLowerInvariant)
            ElseIf Not DataTable.ContainsColumn(gro.Dimension) Then
                serror = String.Format(Literals.TheColumnParameterIsNotFoundTheQuery, gro.Dimension)
            ElseIf gro.Indicator.IsNullOrEmpty Then
                serror = String.Format(Literals.YouMustSpecifyTheParameterColumnForTheChart, Literals.Indicator.ToLowerInvariant)
            ElseIf Not DataTable.ContainsColumn(gro.Indicator) Then
                serror = String.Format(Literals.TheColumnParameterIsNotFoundTheQuery, gro.Indicator)
            End If
        End If
        ErrorMessage = serror
    End Sub
End Class
End Namespace
