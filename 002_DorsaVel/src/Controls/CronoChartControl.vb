' Hosts a DevExpress ChartControl inside a templated WPF control and rebuilds it from a Chart
' description whenever the Chart property changes or the template is applied. RefreshChart drives
' a fixed sequence inside BeginInit/EndInit: it clears the previous diagram, legend and titles,
' then adds the legend and titles, builds the diagram and series from the chart's table, and
' finally configures the axes. The axis step depends on the diagram and secondary Y axes that
' LoadData and CreateSerie have just created, so the order of these steps matters. The
' ChartControl is found in the template part PART_Chart, and nothing is built until that part
' exists.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports ValmeZo
Imports Crono.Sql
Imports DevExpress.Xpf.Charts
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Ribbon
Imports DevExpress.Xpf.RichEdit
Namespace Controls
Public Class CronoChartControl
    Inherits Control

    ''' <summary>
    ''' Registers the Chart dependency property with a change callback and sets this type's default
    ''' template to the entry keyed by CronoChartControl in the CronoChartControlTemplate resource
    ''' dictionary.
    ''' </summary>
    Shared Sub New()

        ChartProperty = _
         DependencyProperty.Register("Chart", GetType(Chart), GetType(CronoChartControl), New FrameworkPropertyMetadata(AddressOf OnChartPropertyChanged))
        Dim rs As New ResourceDictionary() With {.Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/CronoChartControlTemplate.xaml")}
        Control.TemplateProperty.OverrideMetadata(GetType(CronoChartControl), New FrameworkPropertyMetadata(rs(GetType(CronoChartControl))))

    End Sub

    Public Shared ReadOnly ChartProperty As DependencyProperty

    Public Property Chart As Chart
        Get
            Return GetValue(ChartProperty)
        End Get
        Set(value As Chart)
            SetValue(ChartProperty, value)
        End Set
    End Property

    Private _ChartControl As ChartControl
    ''' <summary>
    ''' Any new Chart value, including Nothing, triggers a full rebuild; RefreshChart handles the
    ''' Nothing case by leaving the control empty.
    ''' </summary>
    Private Shared Sub OnChartPropertyChanged(ByVal ccc As CronoChartControl, e As DependencyPropertyChangedEventArgs)
        ccc.RefreshChart()
    End Sub

    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
        ' Chart may be assigned before the template exists, and RefreshChart returns early in that
        ' case, so the chart is rebuilt here once PART_Chart can be found.
        _ChartControl = Me.FindTemplateElement(Of ChartControl)("PART_Chart")
        RefreshChart()
    End Sub

    ''' <summary>
    ''' Each refresh starts from scratch rather than patching the previous chart, and the whole
    ''' rebuild sits between BeginInit and EndInit so the ChartControl applies the changes as one
    ''' batch.
    ''' </summary>
    Public Sub RefreshChart()
        If _ChartControl Is Nothing Then Exit Sub
        Try
            _ChartControl.BeginInit()
            ResetChart()
            ' Exiting inside the Try still runs the Finally block, so EndInit is paired with
            ' BeginInit even when there is no Chart and the control is left reset and empty.
            If Chart Is Nothing Then Exit Sub
            AddLegend()
            AddTitle()
            LoadData()
            ' This runs after LoadData because LoadData creates the diagram and CreateSerie adds
            ' the secondary Y axes that the axis settings are applied to.
            SetAxisData()
        Catch ex As Exception
            Throw
        Finally
            _ChartControl.EndInit()
        End Try
    End Sub

#Region "Leyenda"

    Private Sub AddLegend()
        ' With no Legend object, the null-conditional gives Nothing, the comparison with True is
        ' not True, and no legend is added.
        Dim hasLegend = Chart.Legend?.Visible
        If hasLegend = True Then
            _ChartControl.Legend = New Legend()
            SetLegendPosition(_ChartControl.Legend, Chart.Legend.Position)
            ' Position fixes the legend on one axis and alignment places it along the other, so
            ' the same flag that picks the orientation tells SetLegendAlignment which axis to set.
            SetLegendAlignment(_ChartControl.Legend, Chart.Legend.AlignmentPosition, Chart.Legend.Position.IsVerticalPosition)
            If Chart.Legend.Position.IsVerticalPosition Then
                _ChartControl.Legend.Orientation = Orientation.Horizontal
            End If
        End If
    End Sub

    Private Sub SetLegendPosition(legend As Legend, position As ItemPosition)
        Select Case position
            Case ItemPosition.Bottom
                legend.VerticalPosition = VerticalPosition.BottomOutside
            Case ItemPosition.Top
                legend.VerticalPosition = VerticalPosition.TopOutside
            Case ItemPosition.Left
                legend.HorizontalPosition = HorizontalPosition.LeftOutside
            Case ItemPosition.Right
                legend.HorizontalPosition = HorizontalPosition.RightOutside
        End Select
    End Sub

    ''' <summary>
    ''' When isVerticalPosition is true, alignment sets the horizontal placement (Start is Left, End
    ''' is Right); otherwise it sets the vertical placement (Start is Top, End is Bottom). Center is
    ''' centred in both cases.
    ''' </summary>
    Private Sub SetLegendAlignment(legend As Legend, alignment As ItemPositionAlignment, isVerticalPosition As Boolean)
        If isVerticalPosition Then
            Select Case alignment
                Case ItemPositionAlignment.Start
                    legend.HorizontalPosition = HorizontalPosition.Left
                Case ItemPositionAlignment.[End]
                    legend.HorizontalPosition = HorizontalPosition.Right
                Case ItemPositionAlignment.Center
                    legend.HorizontalPosition = HorizontalPosition.Center
            End Select
        Else
            Select Case alignment
                Case ItemPositionAlignment.Start
                    legend.VerticalPosition = VerticalPosition.Top
                Case ItemPositionAlignment.[End]
                    legend.VerticalPosition = VerticalPosition.Bottom
                Case ItemPositionAlignment.Center
                    legend.VerticalPosition = VerticalPosition.Center
            End Select
        End If
    End Sub

#End Region


#Region "Título"

    Private Sub AddTitle()

        ' The null-conditional makes a missing Header skip the title. The title uses the header's
        ' FontSize, while the subtitle below always gets a fixed size of 14.
        If Chart.Header?.Title.IsNotNullOrEmpty Then
            AddTitle(Chart.Header.Title, Chart.Header.FontSize)
        End If

        If Chart.Header?.Subtitle.IsNotNullOrEmpty Then
            AddTitle(Chart.Header.Subtitle, 14)
        End If

    End Sub

    ''' <summary>
    ''' Titles are centred and added in call order, so the title comes before the subtitle. A
    ''' fontSize without a value leaves the Title's default size.
    ''' </summary>
    Private Sub AddTitle(title As String, fontSize As Integer?)
        Dim cTitle = New Title
        cTitle.Content = title
        cTitle.HorizontalAlignment = HorizontalAlignment.Center
        If fontSize.HasValue Then
            cTitle.FontSize = fontSize.Value
        End If
        _ChartControl.Titles.Add(cTitle)

    End Sub

#End Region


#Region "Ejes"
    Private Sub ApplyXAxisFix(ByVal diagram As XYDiagram2D)
        diagram.ActualAxisX.WholeRange = New Range()
        diagram.ActualAxisX.WholeRange.SetMinMaxValues(diagram.ActualAxisX.WholeRange.ActualMinValue, diagram.ActualAxisX.WholeRange.ActualMaxValue)
    End Sub

    Private Sub SetAxisData()
        Dim diagram As XYDiagram2D

        If TypeOf _ChartControl.Diagram Is XYDiagram2D Then
            diagram = TryCast(_ChartControl.Diagram, XYDiagram2D)

            ' Argument-axis settings apply only to the X axis and only when an ArgumentAxis is
            ' described; otherwise the X axis keeps its defaults.
            If Chart.ArgumentAxis IsNot Nothing Then
                diagram.SetAxisXTitle(Chart.ArgumentAxis?.Name)
                diagram.ActualAxisX.GridLinesVisible = Chart.ArgumentAxis.GridVisible
                diagram.ActualAxisX.Visible = Chart.ArgumentAxis.Visible
            End If

            Dim index As Integer = 0
            ' Measure axes map by position. The first configures the primary Y axis, and the n-th
            ' after it configures SecondaryAxesY(n-1), the secondary axes CreateSerie added in
            ' series order. For example, with three measure axes, the second and third configure
            ' the axes created for the first and second series flagged SecondaryAxis.
            For Each data As ChartAxis In Chart.MeasureAxis
                If index = 0 Then
                    SetYAxisData(diagram.ActualAxisY, data)
                Else
                    SetYAxisData(diagram.SecondaryAxesY(index - 1), data)
                End If
                index += 1
            Next

            ' Rotating the XY diagram swaps the axes on screen, which draws the bars or lines
            ' horizontally.
            If Chart.IsHorizontal Then
                diagram.Rotated = True
            End If

        End If

    End Sub

    Private Sub SetYAxisData(axis As AxisY2D, data As ChartAxis)

        ' Either argument may be Nothing here, for instance when a measure axis entry itself is
        ' Nothing, and then the axis is left as it is.
        If axis Is Nothing OrElse data Is Nothing Then
            Exit Sub
        End If

        If data.Name.IsNotNullOrEmpty Then
            axis.SetAxisTitle(data.Name)
        End If

        ' An explicit Min or Max also zeroes the side margin on that end, so the axis starts or
        ' ends exactly at the given value instead of padding past it.
        Dim rangeYAxis = New Range()
        If data.Min.HasValue Then
            rangeYAxis.MinValue = data.Min
            rangeYAxis.StartSideMargin = 0
        End If

        If data.Max.HasValue Then
            rangeYAxis.MaxValue = data.Max
            rangeYAxis.EndSideMargin = 0
        End If

        If data.BegintAtZero IsNot Nothing Then
            rangeYAxis.SetValue(AxisY2D.AlwaysShowZeroLevelProperty, data.BegintAtZero)
        End If

        ' The new Range replaces the axis range only when Min, Max or BegintAtZero is given; with
        ' none of them the axis keeps its automatic range.
        If (data.Max.HasValue OrElse data.Min.HasValue) Or
            data.BegintAtZero IsNot Nothing Then

            axis.WholeRange = rangeYAxis
        End If

        ' A Step turns off automatic grid spacing and puts a grid line every Step units; for
        ' example, Step 25 gives lines at 0, 25, 50 and so on.
        If data.Step.HasValue Then
            axis.NumericScaleOptions = New ContinuousNumericScaleOptions() With {.AutoGrid = False, .GridSpacing = data.Step.Value}
        End If

        axis.GridLinesVisible = data.GridVisible
        ' Interlaced bands are tied to the grid flag, so a hidden grid also removes the
        ' alternating background stripes.
        axis.Interlaced = data.GridVisible
        axis.Visible = data.Visible

    End Sub

#End Region

#Region "Datos"

    Private Sub LoadData()
        ' With no Data or no series, no diagram is created, so the diagram stays Nothing from
        ' ResetChart and SetAxisData does nothing.
        If Chart.Data IsNot Nothing AndAlso Chart.Series.IsNotEmpty() Then
            _ChartControl.DataSource = Chart.Table

            ' The diagram kind comes from the first series' subtype only, and every series is
            ' added to that one diagram.
            Dim type = ChartFactory.DxSerieTypeFromChartSerieSubtype(Chart.Series.First.Subtype)
            _ChartControl.Diagram = ChartFactory.CreateDiagramBySeriesType(type)

            For Each series In Chart.Series
                _ChartControl.Diagram.Series.Add(CreateSerie(series))
            Next

        End If
    End Sub

    Private Function CreateSerie(serie As ChartSerie) As Series
        ' Every series binds its arguments to the chart's Argument column and its values to the
        ' column named after the series, which is also the name shown in the legend.
        Dim result = ChartFactory.CreateSeriesInstanceByChartSerieSubtype(serie.Subtype)
        result.ArgumentDataMember = Chart.Argument.Name
        result.ValueDataMember = serie.Name
        result.DisplayName = serie.Name
        ' Only series types that implement ISupportStackedGroup take the Stack value; others
        ' ignore it.
        If TypeOf result Is ISupportStackedGroup Then
            result.Cast(Of ISupportStackedGroup).StackedGroup = serie.Stack
        End If
        ' Each series flagged SecondaryAxis gets its own new secondary Y axis, appended in series
        ' order; SetAxisData relies on that order. On a diagram that is not XYDiagram2D the flag
        ' has no effect.
        If serie.SecondaryAxis Then
            If TypeOf _ChartControl.Diagram Is XYDiagram2D Then
                Dim diagram2D As XYDiagram2D = _ChartControl.Diagram
                Dim newAxis As SecondaryAxisY2D = New SecondaryAxisY2D
                diagram2D.SecondaryAxesY.Add(newAxis)
                XYDiagram2D.SetSeriesAxisY(result, newAxis)


            End If

        End If
        Return result

    End Function

#End Region

#Region "Resetear"
    ''' <summary>
    ''' Without this, titles would pile up on every refresh, and an old legend or diagram would stay
    ''' when the new Chart has none.
    ''' </summary>
    Private Sub ResetChart()
        _ChartControl.Diagram = Nothing
        _ChartControl.Legend = Nothing
        _ChartControl.Titles.Clear()
    End Sub
#End Region
End Class
End Namespace
