Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' The members have no explicit values, so each one equals its position, with Bars as 0.
    ''' </summary>
    Public Enum CronoXmlChartType
        Bars
        HoritzontalBars
        Lines
        CurvedLines
        Areas
        Points
        Bubbles
        Pie
        Gauges
    End Enum
End Namespace
