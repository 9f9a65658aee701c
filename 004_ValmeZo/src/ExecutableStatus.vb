Public Enum ActiveDirectoryGroupType
    Computer
    Group
    OrganizationalUnit
    ''' <summary>
    ''' Undefined is 3, so the zero default is Computer, not Undefined.
    ''' </summary>
    Undefined
End Enum

Public Enum ConnectionMode
    [Default]
    Custom
End Enum
