#If NET Then

''' <summary>
''' It indicates that permissions a role grants or denies
''' </summary>
Public Enum AccessMode
    ''' <summary>
    ''' V
    ''' </summary>
    Show

    ''' <summary>
    ''' M
    ''' </summary>
    Modify

End Enum
#End If
