''' <summary>
''' Where pivot column totals go, with Left as the zero default.
''' </summary>
Public Enum PivotTableColumnTotalsLocation
    Left
    Right
End Enum
