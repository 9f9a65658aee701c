#If SQL Then

''' <summary>
''' Types of one stored procedure
''' </summary>
Public Enum RoutineTypes
    Procedure
    ''' <summary>
    ''' Function is bracketed because it is a Visual Basic keyword.
    ''' </summary>
    [Function]
End Enum
#End If
