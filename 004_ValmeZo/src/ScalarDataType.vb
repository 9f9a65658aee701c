Public Enum ScalarDataType
    ''' <summary>
    ''' String, Boolean and Date are bracketed as Visual Basic type keywords.
    ''' </summary>
    [String]
    Number
    [Boolean]
    [Date]
    ''' <summary>Text as it comes, like String.</summary>
    Text
End Enum
