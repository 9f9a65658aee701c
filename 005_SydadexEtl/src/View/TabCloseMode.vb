' Which tabs to close: one given tab, all saved, all temporary, or all.
Namespace View
Public Enum TabCloseMode
    Specific
    AllSaved
    AllTemporal
    All
End Enum
End Namespace
