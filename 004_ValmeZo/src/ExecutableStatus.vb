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
    ''' <summary>
    ''' The catalog is reached through the endpoints of its server rather than a connection of
    ''' its own.
    ''' </summary>
    UseServerEndPoints
End Enum
