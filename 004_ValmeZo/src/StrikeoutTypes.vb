#If CRONOSQL OrElse CRONOWEB OrElse CRONONET OrElse CRONOCLI Then
''' <summary>
''' Text strike through types
''' </summary>
Public Enum StrikeoutTypes
    None
    [Single]
    ''' <summary>
    ''' Single and Double are bracketed as Visual Basic type keywords.
    ''' </summary>
    [Double]
End Enum
#End If
