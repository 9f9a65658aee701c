''' <summary>
''' Types of graphics
''' </summary>
Public Enum PanelType
    ''' <summary>
    ''' Panel kinds, numbered implicitly from Undefined = 0 in declaration order and grouped in
    ''' regions that match the PanelSuperType families, plus TreeMap, which has no family there.
    ''' Inserting a member shifts every later number.
    ''' </summary>
    Undefined
#Region "Table"
    Table
    DynamicTable
    PivotTable
    HierarchicalTable
    CardView
#End Region ' Table

#Region "Bars"
    Bars
    BarsStacked
    BarsFullStacked
    BarsHorizontal
    BarsHorizontalStacked
    BarsHorizontalFullStacked
#End Region ' Bars

#Region "Areas"
    Areas
    AreasStacked
    AreasFullStacked
    AreasCorved
    AreasCorvedStacked
    AreasCorvedFullStacked
    AreasStep
#End Region ' Areas

#Region "Lines"
    ''' <summary>
    ''' Line is 19, because Undefined, five table kinds, six bar kinds and seven area kinds come
    ''' before it.
    ''' </summary>
    Line
    LineCorved
    LineStep
#End Region ' Lines

#Region "Pie"
    Pie
    Donut
    NestedDonut
#End Region ' Pie

#Region "PointsXY"
    PointsXY
    Bubble
#End Region ' PointsXY

#Region "Gauge"
    GaugeLeft
    GaugeRight
    GaugeSemiCircle
    GaugeFullCircle
    GaugeCar
#End Region ' Gauge

#Region "Funnel"
    Funnel
#End Region ' Funnel

#Region "Stock"
    Stock
    CandleStick
#End Region ' Stock


#Region "Map"
    MapCircular
    MapColorized
#End Region ' Map


#Region "Selector"
    DateSelector
#End Region ' Selector

#Region "Scheduler"
    Scheduler
#End Region ' Scheduler

#Region "TreeMap"
    TreeMap
#End Region ' TreeMap

End Enum
