''' <summary>
''' Four copy kinds, numbered 0 to 3 in declared order.
''' </summary>
Public Enum CopyTypes
    All
    Image
    Html
    Text
End Enum
