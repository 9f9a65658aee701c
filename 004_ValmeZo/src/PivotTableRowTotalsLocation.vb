''' <summary>
''' Where pivot row totals go, with Top as the zero default.
''' </summary>
Public Enum PivotTableRowTotalsLocation
    Top
    Bottom
    InRow


End Enum
