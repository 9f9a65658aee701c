''' <summary>
''' Declares the persisted settings of a report panel and of the sheet that holds it. A panel points
''' back to its sheet and a sheet points back to its report; those back-references and the sheet's
''' Panels list carry Sql.NoSerialize, unlike the panel's own settings. The panel settings are
''' grouped by the view they configure: table statistics, pivot totals, chart, gauge, map, ranges,
''' data input and scheduler, and several of them pair Sql.DefaultValue with
''' Sql.DontSerializeDefaultValue.
''' </summary>
<Sql.SDL("PANEL")>
Public Interface IPanel
    Property Guid As String
    Property Name As String
    ''' <summary>
    ''' Back-reference to the owning sheet, whose ISheet.Panels lists the panel in the other
    ''' direction; both links are marked Sql.NoSerialize.
    ''' </summary>
    <Sql.NoSerialize> Property Sheet As ISheet
    Property FontProperties As IFontProperties
    Property PanelQuery As IQuery
    ''' <summary>
    ''' ChartSerieType in IQueryColumn uses this same PanelType enumeration, with
    ''' PanelType.Undefined as its declared default.
    ''' </summary>
    Property Type As PanelType
    Property LockQuery As Boolean
    Property ShowFilters As Boolean
    Property AllowMoveColumns As Boolean
    Property IsSelectionRequired As Boolean
    Property GridFormat As String
    Property DynamicGridFormat As String
    Property AllowPropagateFilters As Boolean
    Property AllowSorting As Boolean
    Property AllowFilterResult As Boolean
    Property TableCellMerge As Boolean
    Property ShowVerticalLines As Boolean
    Property ShowHoritzontalLines As Boolean
    Property ShowZebraStripes As Boolean
    Property ShowGroupbox As Boolean
    ' Estadísticas
    <Sql.DontSerializeDefaultValue>
    <Sql.DefaultValue(Common.TableTotalSummaryLocation.Bottom)>
    Property TableTotalSummaryLocation As TableTotalSummaryLocation
    Property ShowHeaders As Boolean
    Property ShowRowHeaders As Boolean
    Property AdjustWidth As Boolean
    Property ShowSearchPanel As Boolean
    ' Tabla dinámica
    <Sql.DontSerializeDefaultValue>
    <Sql.DefaultValue(Common.PivotTableColumnTotalsLocation.Right)>
    Property PivotTableColumnTotalsLocation As PivotTableColumnTotalsLocation
    ''' <summary>
    ''' The declared default here is InRow, while the column totals location just above declares
    ''' Right.
    ''' </summary>
    <Sql.DontSerializeDefaultValue>
    <Sql.DefaultValue(Common.PivotTableRowTotalsLocation.InRow)>
    Property PivotTableRowTotalsLocation As PivotTableRowTotalsLocation
    ''' <summary>
    ''' Three of the four pivot total flags declare True as their default; only
    ''' PivotTableShowColumnTotals declares False.
    ''' </summary>
    <Sql.DontSerializeDefaultValue>
    <Sql.DefaultValue(True)>
    Property PivotTableShowColumnGrandTotals As Boolean
    ''' <summary>
    ''' This is the only pivot total flag whose declared default is False.
    ''' </summary>
    <Sql.DontSerializeDefaultValue>
    <Sql.DefaultValue(False)>
    Property PivotTableShowColumnTotals As Boolean
    <Sql.DontSerializeDefaultValue>
    <Sql.DefaultValue(True)>
    Property PivotTableShowRowGrandTotals As Boolean
    <Sql.DontSerializeDefaultValue>
    <Sql.DefaultValue(True)>
    Property PivotTableShowRowTotals As Boolean
    ' Gráfico
    Property AllowHorizontalNavigation As Boolean
    Property AllowVerticalNavigation As Boolean
    Property ArgumentsSwapped As Boolean
    Property ShowLabels As Boolean
    Property ShowLegend As Boolean
    Property AnimateChart As Boolean
    Property ShowMarkers As Boolean
    Property ShowCrosshairLines As Boolean
    Property ChartPalete As ChartPalette
    Property AlwaysShowZero As Boolean
    ''' <summary>
    ''' The chart Y bounds are nullable, so Nothing is a value distinct from every number, unlike
    ''' the plain Double gauge bounds below.
    ''' </summary>
    Property ChartMaxYValue As Double?
    Property ChartMinYValue As Double?
    ' Gauge
    Property GaugeMaxValue As Double
    Property GaugeMinValue As Double
    Property GaugeStyleType As GaugeStyleTypes
    Property GaugeFlipColors As Boolean
    ' Mapa
    Property MapShowScale As Boolean
    Property MapShowNavigationControls As Boolean
    Property MapShowCoordinates As Boolean
    ''' <summary>
    ''' The map shape bounds are nullable like the chart bounds, while the step and colour counts
    ''' after them are plain Integers.
    ''' </summary>
    Property MapShapeMaxValue As Double?
    Property MapShapeMinValue As Double?
    Property MapShapeNumSteps As Integer
    Property MapShapeNumColors As Integer
    Property MapCircleCalculateSizeFromIndicator As Boolean
    ' Rangos
    Property RangeChartType As RangeChartType
    ' Data input
    Property DataInputAllowInsert As Boolean
    Property DataInputAllowDelete As Boolean
    Property DataInputBussinessActionForRows As String
    Property DataInputBussinessActionAtBeginning As String
    Property DataInputBussinessActionAtEnd As String
    ' Scheduler
    Property SchedulerProperties As ISchedulerProperties
End Interface

<Sql.SDL("SHEET")>
Public Interface ISheet
    Inherits IDocumentableTreeItem

    Property Guid As String
    ''' <summary>
    ''' Back-reference to the owning report, which lists its sheets through IReport.Sheets; this
    ''' link is marked Sql.NoSerialize.
    ''' </summary>
    <Sql.NoSerialize> Property Report As IReport
    ''' <summary>
    ''' Each panel listed here points back to this sheet through IPanel.Sheet.
    ''' </summary>
    <Sql.NoSerialize> Property Panels As IEnumerable(Of IPanel)
    Property Image As IImageBytes
    Property Layout As Layout
    Property IsVisible As Boolean
    Property PropagationMode As PropagationMode
    ''' <summary>
    ''' IReport declares the same pair under the names Predicates and ReportPredicates: a
    ''' Sql.ISydadexConsulta beside a list of IQueryPredicateBase.
    ''' </summary>
    Property Predicates As Sql.ISydadexConsulta
    Property SheetPredicates As IEnumerable(Of IQueryPredicateBase)
    Property Documentation As String
End Interface
