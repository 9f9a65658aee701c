' Table preview tabs: its code, its values, and its most recent loads.
Namespace View
Public Enum TablePreviewInfoControlViews
    Code
    Values
    LastsLoads
End Enum
End Namespace
