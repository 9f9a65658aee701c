' Maps the application's panel types and series subtypes to DevExpress WPF series types, and each
' series type to the diagram class that hosts it, then builds those diagrams and series by
' reflection. A default ring marker, the palettes found in the DevExpress assembly and the
' series-to-diagram table are each built lazily on first access and cached in module fields, with
' no locking. Panel-type lookups go through TipoGraficoDevExpress and then SeriesTypes, so every
' type that method returns must be a key in the table. Helpers also fill a funnel from one data
' row and read, rescale and merge point arguments and values.
Imports System.Drawing
Imports System.Globalization
Imports System.Windows.Media
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
Imports DevExpress.Xpf.Charts

Public Module ChartFactory
    Public Class SeriesTypeDescriptor
        Public Property DisplayText As String
        Public Property DisplayImage As ImageSource
    End Class

    Private _DefaultBubbleMarker As Marker2DModel
    Public ReadOnly Property DefaultBubbleMarker As Marker2DModel
        Get
            If _DefaultBubbleMarker Is Nothing Then
                ' Single throws unless exactly one predefined marker kind has the ring type; the
                ' instance comes from that type's parameterless constructor.
                _DefaultBubbleMarker = CType(Activator.CreateInstance(Marker2DModel.GetPredefinedKinds().Where(Function(m) m.Type = GetType(RingMarker2DModel)).Single.Type), Marker2DModel)
            End If
            Return _DefaultBubbleMarker
        End Get
    End Property

    Private _AvaliablePalettes As List(Of PredefinedPalette)
    Public ReadOnly Property AvaliablePalettes As IEnumerable(Of PredefinedPalette)
        Get
            If _AvaliablePalettes Is Nothing Then
                ' Every class in the assembly that declares PredefinedPalette and derives from it
                ' is instantiated with its parameterless constructor, once, and the list is kept.
                _AvaliablePalettes = GetType(PredefinedPalette).Assembly.GetTypes.Where(Function(type) type.IsClass AndAlso
                                                                                                       type.IsSubclassOf(GetType(PredefinedPalette))).Select(
                    Function(type) CType(Activator.CreateInstance(type), PredefinedPalette)).ToList
            End If
            Return _AvaliablePalettes
        End Get
    End Property

#Region "Nueva paleta DevExpress"
    Public Function PaletaColoresDevExpress(paleta As ChartPalette) As PredefinedPalette
        ' Matches a palette whose name equals the chart palette's description; returns Nothing
        ' when none matches.
        Return AvaliablePalettes.FirstOrDefault(Function(p) p.PaletteName.Equals(paleta.DescriptionAttribute))
    End Function
#End Region

    Private _SeriesTypes As Dictionary(Of Type, Type)
    Public ReadOnly Property SeriesTypes As Dictionary(Of Type, Type)
        Get
            If _SeriesTypes Is Nothing Then
                _SeriesTypes = CreateSeriesTypes()
            End If
            Return _SeriesTypes
        End Get
    End Property

    Private ReadOnly XYDiagram2DType As Type = GetType(XYDiagram2D)
    Private ReadOnly SimpleDiagram2DType As Type = GetType(SimpleDiagram2D)

    ''' <summary>
    ''' Key is a series type, value is the diagram type it is drawn on (XY or simple); Add throws on
    ''' a repeated key, so each series type may be listed only once.
    ''' </summary>
    Private Function CreateSeriesTypes() As Dictionary(Of Type, Type)
        Dim result = New Dictionary(Of Type, Type)
        result.Add(GetType(AreaSeries2D), XYDiagram2DType)
        result.Add(GetType(AreaStackedSeries2D), XYDiagram2DType)
        result.Add(GetType(AreaFullStackedSeries2D), XYDiagram2DType)
        result.Add(GetType(AreaStepSeries2D), XYDiagram2DType)
        result.Add(GetType(BarSideBySideSeries2D), XYDiagram2DType)
        result.Add(GetType(BarStackedSeries2D), XYDiagram2DType)
        result.Add(GetType(BarFullStackedSeries2D), XYDiagram2DType)
        result.Add(GetType(BarSideBySideStackedSeries2D), XYDiagram2DType)
        result.Add(GetType(BarSideBySideFullStackedSeries2D), XYDiagram2DType)
        result.Add(GetType(SplineAreaSeries2D), XYDiagram2DType)
        result.Add(GetType(SplineAreaStackedSeries2D), XYDiagram2DType)
        result.Add(GetType(SplineAreaFullStackedSeries2D), XYDiagram2DType)
        result.Add(GetType(SplineSeries2D), XYDiagram2DType)
        result.Add(GetType(LineSeries2D), XYDiagram2DType)
        result.Add(GetType(LineStepSeries2D), XYDiagram2DType)
        result.Add(GetType(PieSeries2D), SimpleDiagram2DType)
        result.Add(GetType(NestedDonutSeries2D), SimpleDiagram2DType)

        result.Add(GetType(BubbleSeries2D), XYDiagram2DType)
        result.Add(GetType(FunnelSeries2D), SimpleDiagram2DType)
        result.Add(GetType(StockSeries2D), XYDiagram2DType)
        result.Add(GetType(CandleStickSeries2D), XYDiagram2DType)
        Return result
    End Function

    ''' <summary>
    ''' Horizontal panel types map to the same series type as their vertical ones, so orientation is
    ''' not carried here; any unlisted panel type falls back to side-by-side bars.
    ''' </summary>
    Public Function TipoGraficoDevExpress(tipo As PanelType) As Type

        Select Case tipo
            Case PanelType.Bars, PanelType.BarsHorizontal
                Return GetType(BarSideBySideSeries2D)
            Case PanelType.BarsStacked, PanelType.BarsHorizontalStacked
                Return GetType(BarStackedSeries2D)
            Case PanelType.BarsFullStacked, PanelType.BarsHorizontalFullStacked
                Return GetType(BarFullStackedSeries2D)
            Case PanelType.Areas
                Return GetType(AreaSeries2D)
            Case PanelType.AreasStacked
                Return GetType(AreaStackedSeries2D)
            Case PanelType.AreasFullStacked
                Return GetType(AreaFullStackedSeries2D)
            Case PanelType.AreasCorved
                Return GetType(SplineAreaSeries2D)
            Case PanelType.AreasCorvedStacked
                Return GetType(SplineAreaStackedSeries2D)
            Case PanelType.AreasCorvedFullStacked
                Return GetType(SplineAreaFullStackedSeries2D)
            Case PanelType.AreasStep
                Return GetType(AreaStepSeries2D)
            Case PanelType.Line
                Return GetType(LineSeries2D)
            Case PanelType.LineCorved
                Return GetType(SplineSeries2D)
            Case PanelType.LineStep
                Return GetType(LineStepSeries2D)
            Case PanelType.Pie
                Return GetType(PieSeries2D)
            Case PanelType.Donut
                Return GetType(NestedDonutSeries2D)
            Case PanelType.Bubble, PanelType.PointsXY
                Return GetType(BubbleSeries2D)
            Case PanelType.Funnel
                Return GetType(FunnelSeries2D)
            Case PanelType.Stock
                Return GetType(StockSeries2D)
            Case PanelType.CandleStick
                Return GetType(CandleStickSeries2D)
            Case Else
                Return GetType(BarSideBySideSeries2D)
        End Select
    End Function

    ''' <summary>
    ''' Differs from TipoGraficoDevExpress: stacked bars map to the side-by-side stacked types, and
    ''' Donut maps to a pie series rather than a nested donut. Any subtype not listed, candlesticks
    ''' included, throws NotImplementedException with a localized message naming the subtype.
    ''' </summary>
    Public Function DxSerieTypeFromChartSerieSubtype(type As ChartSerieSubtype) As Type
        Select Case type
            Case ChartSerieSubtype.Bar, ChartSerieSubtype.HorizontalBar
                Return GetType(BarSideBySideSeries2D)
            Case ChartSerieSubtype.StackedBar, ChartSerieSubtype.StackedHorizontalBar
                Return GetType(BarSideBySideStackedSeries2D)
            Case ChartSerieSubtype.FullStackedBar, ChartSerieSubtype.FullStackedHorizontalBar
                Return GetType(BarSideBySideFullStackedSeries2D)
            Case ChartSerieSubtype.Area
                Return GetType(AreaSeries2D)
            Case ChartSerieSubtype.StackedArea
                Return GetType(AreaStackedSeries2D)
            Case ChartSerieSubtype.FullStackedArea
                Return GetType(AreaFullStackedSeries2D)
            Case ChartSerieSubtype.SplineArea
                Return GetType(SplineAreaSeries2D)
            Case ChartSerieSubtype.StackedSplineArea
                Return GetType(SplineAreaStackedSeries2D)
            Case ChartSerieSubtype.FullStackedSplineArea
                Return GetType(SplineAreaFullStackedSeries2D)
            Case ChartSerieSubtype.Line
                Return GetType(LineSeries2D)
            Case ChartSerieSubtype.Spline
                Return GetType(SplineSeries2D)
            Case ChartSerieSubtype.Donut, ChartSerieSubtype.Pie
                Return GetType(PieSeries2D)
            Case ChartSerieSubtype.PointsXY, ChartSerieSubtype.Bubble
                Return GetType(BubbleSeries2D)
                'No soporta velas pq no dejan poner y tampoco hay forma 
                'de metel el valor de apertura
            Case ChartSerieSubtype.Stock
                Return GetType(StockSeries2D)
            Case Else
                Throw New NotImplementedException(String.Format(Literals.SerieTypeParameterBetweenQuoutesNotImplemented, type.ToString))
        End Select

    End Function
#Region "GetDiagramType"

    ''' <summary>
    ''' Two lookups, e.g. PanelType.Pie gives PieSeries2D, which gives SimpleDiagram2D; Item throws
    ''' KeyNotFoundException if the series type is not in the table.
    ''' </summary>
    Public Function DiagramTypeFromPanelType(panelType As PanelType) As Type
        Return SeriesTypes.Item(TipoGraficoDevExpress(panelType))
    End Function

#End Region

    Public Function CreateDiagramByPanelType(panelType As PanelType) As Diagram
        Return CreateDiagramBySeriesType(TipoGraficoDevExpress(panelType))
    End Function

#Region "Factory methods"
    ''' <summary>
    ''' seriesType must be a key in SeriesTypes or Item throws; the diagram comes from the mapped
    ''' type's parameterless constructor.
    ''' </summary>
    Public Function CreateDiagramBySeriesType(seriesType As Type) As Diagram
        Return CType(Activator.CreateInstance(SeriesTypes.Item(seriesType)), Diagram)
    End Function

    ''' <summary>
    ''' Same type that TipoGraficoDevExpress falls back to for unlisted panel types.
    ''' </summary>
    Public ReadOnly DefaultSeriesType As Type = GetType(BarSideBySideSeries2D)

    ''' <summary>
    ''' A new DevExpress series of the type that draws the subtype; throws for a subtype that has
    ''' none, as DxSerieTypeFromChartSerieSubtype does.
    ''' </summary>
    Public Function CreateSeriesInstanceByChartSerieSubtype(subtype As ChartSerieSubtype) As Series
        Return CType(Activator.CreateInstance(DxSerieTypeFromChartSerieSubtype(subtype)), Series)
    End Function

#End Region

#Region "Population"

    ''' <summary>
    ''' Each column becomes one point whose argument is the column name and whose value is the first
    ''' row's cell for that column, so the table needs at least one row and non-null cells
    ''' convertible to Double.
    ''' </summary>
    Public Sub PopulateFunnelWithoutDimensions(serie As Series, dt As DataTable)
        Dim seriesList = New List(Of SeriesPoint)
        For i = 0 To dt.Columns.Count - 1
            Dim sp = New SeriesPoint
            sp.Argument = dt.Columns(i).ColumnName
            sp.Value = CType(dt.Rows(0)(sp.Argument), Double)
            seriesList.Add(sp)
        Next
        ' Points are added largest first; e.g. columns A=3 and B=7 give B (7) then A (3).
        serie.Points.AddRange(seriesList.OrderByDescending(Function(p) p.Value).ToList)

    End Sub

#End Region

#Region "SeriesPoint Utilities"
    ''' <summary>
    ''' Finds which typed form the point's argument has by comparing the invariant-culture text of
    ''' the numeric and date forms with ActualArgument using EsIgualA; numeric is tried first, and
    ''' the raw Argument is returned when neither matches.
    ''' </summary>
    Public Function CurrentArgument(p As SeriesPoint) As Object
        If p.NumericalArgument.ToString(CultureInfo.InvariantCulture).EsIgualA(p.ActualArgument) Then
            Return p.NumericalArgument
        ElseIf p.DateTimeArgument.ToString(CultureInfo.InvariantCulture).EsIgualA(p.ActualArgument) Then
            Return p.DateTimeArgument
        Else
            Return p.Argument
        End If
    End Function

    ''' <summary>
    ''' Must test in the same order as CurrentArgument so the scale type agrees with the argument it
    ''' returns.
    ''' </summary>
    Public Function CurrentArgumentScaleType(p As SeriesPoint) As ScaleType
        If (p.NumericalArgument.ToString(CultureInfo.InvariantCulture).EsIgualA(p.ActualArgument)) Then
            Return ScaleType.Numerical
        ElseIf p.DateTimeArgument.ToString(CultureInfo.InvariantCulture).EsIgualA(p.ActualArgument) Then
            Return ScaleType.DateTime
        Else
            Return ScaleType.Qualitative
        End If
    End Function

    ''' <summary>
    ''' Non-string arguments are replaced by their formatted text only when a format is given;
    ''' string arguments and unformatted ones are left unchanged.
    ''' </summary>
    Public Sub SetQualitative(serie As Series, stringFormat As String)
        serie.ArgumentScaleType = ScaleType.Qualitative
        For Each p As SeriesPoint In serie.Points
            Dim argument As Object = CurrentArgument(p)
            If TypeOf (argument) IsNot String Then
                If stringFormat.IsNotNullOrEmpty Then
                    p.Argument = stringFormat.ApplyFormatTo(argument)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only the first point with a non-empty argument decides the scale for the whole series; with
    ''' no points or only empty arguments the scale stays Auto.
    ''' </summary>
    Public Sub SetDefaultScaleType(serie As Series)
        Dim argumentScaleType As ScaleType = ScaleType.Auto
        For Each p As SeriesPoint In serie.Points
            Dim argument As Object = CurrentArgument(p)
            If argument IsNot Nothing AndAlso argument.ToString.IsNotNullOrEmpty Then
                argumentScaleType = CurrentArgumentScaleType(p)
                Exit For
            End If
        Next
        serie.ArgumentScaleType = argumentScaleType
    End Sub

    ''' <summary>
    ''' If exactly one side is NaN the other is kept; otherwise the two are added. E.g. NaN and 4
    ''' give 4, 3 and NaN give 3, 3 and 4 give 7, and NaN and NaN stay NaN.
    ''' </summary>
    Public Sub CombineValue(p As SeriesPoint, value As Double)
        Dim isNaN As Boolean = Double.IsNaN(value)
        If isNaN <> Double.IsNaN(p.Value) Then
            p.Value = If(isNaN, p.Value, value)
        Else
            p.Value += value
        End If
    End Sub

    ''' <summary>
    ''' Formats with the invariant culture so, e.g., 1.5 matches "1.5" whatever the current culture;
    ''' a Nothing argument formats as an empty string.
    ''' </summary>
    Public Function IsUsingArgument(p As SeriesPoint, argument As Object) As Boolean
        Return String.Format(CultureInfo.InvariantCulture, "{0}", argument) = p.ActualArgument
    End Function
#End Region

End Module
