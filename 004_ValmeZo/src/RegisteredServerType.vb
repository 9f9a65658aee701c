''' <summary>
''' Kinds of registered server entry, where Server is the zero default.
''' </summary>
Public Enum RegisteredServerType
    Server
    Location
End Enum
