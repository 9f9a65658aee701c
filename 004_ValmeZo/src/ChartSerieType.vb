''' <summary>
''' Four basic chart series types, each tied to a fixed lower-case code such as "xy" for PointsXY.
''' </summary>
Public Enum ChartSerieType
    <NonTranslatableDescription("bar")>
    Bar
    <NonTranslatableDescription("line")>
    Line
    <NonTranslatableDescription("pie")>
    Pie
    <NonTranslatableDescription("xy")>
    PointsXY
End Enum
