''' <summary>
''' Members take the implicit values 0 to 17 in order, so inserting one shifts every later
''' value.
''' </summary>
Public Enum ChartSerieSubtype
    Bar
    StackedBar
    FullStackedBar
    HorizontalBar
    StackedHorizontalBar
    FullStackedHorizontalBar
    Line
    Spline
    Area
    SplineArea
    StackedArea
    StackedSplineArea
    FullStackedArea
    FullStackedSplineArea
    Pie
    Donut
    PointsXY
    Bubble
    ''' <summary>
    ''' Open, high, low and close values drawn as stock bars: value 18, after the members above.
    ''' </summary>
    Stock
End Enum
