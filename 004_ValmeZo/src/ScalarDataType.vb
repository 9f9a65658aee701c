Public Enum ScalarDataType
    ''' <summary>
    ''' String, Boolean and Date are bracketed as Visual Basic type keywords.
    ''' </summary>
    [String]
    Number
    [Boolean]
    [Date]
End Enum
