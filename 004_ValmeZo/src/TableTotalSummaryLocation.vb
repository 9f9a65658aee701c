''' <summary>
''' Where table totals appear, with None as the zero default.
''' </summary>
Public Enum TableTotalSummaryLocation
    None
    Top
    Bottom
End Enum
