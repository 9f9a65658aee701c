''' <summary>
''' Four message styles, numbered 0 to 3 in declaration order.
''' </summary>
Public Enum MessageStyleEnum
    Important
    Informative
    Success
    [Error]
End Enum
