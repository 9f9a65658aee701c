''' <summary>
''' Broad panel families, which PanelType's regions mirror, except for TreeMap.
''' </summary>
Public Enum PanelSuperType
    Undefined
    Table
    Bar
    Area
    Line
    Pie
    PointsXY
    Gauge
    Funnel
    Stock
    Map
    Selector
    Scheduler
End Enum
