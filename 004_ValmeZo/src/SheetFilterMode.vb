''' <summary>
''' Sheet filter scope, where Global needs brackets because it is a keyword.
''' </summary>
Public Enum SheetFilterMode
    [Global]
    NotGlobal
End Enum
