' Range chart styles, built only when the XML compile constant is defined.
#If XML Then
Public Enum RangeChartType
    Line
    Area
    Bar
End Enum
#End If
