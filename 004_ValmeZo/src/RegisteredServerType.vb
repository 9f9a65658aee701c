Public Enum RegisteredServerType
    ''' <summary>
    ''' Server is 0, so it is the value of an unset field.
    ''' </summary>
    Server
    Location
    ''' <summary>
    ''' A Sydadex server, reached at its address: the same as Server.
    ''' </summary>
    SydadexServer = Server
    ''' <summary>
    ''' An external server reached as a directory location: the same as Location.
    ''' </summary>
    ExternalServer = Location
End Enum
