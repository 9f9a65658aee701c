''' <summary>
''' Authorization choices; None, value 0, is the default ahead of the other two modes.
''' </summary>
Public Enum AuthorizationMode
    None
    AllowAnonymous
    Authenticated
End Enum
