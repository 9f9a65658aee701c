''' <summary>
''' Operating systems the program knows, with Unknown = 0 as the default for an unset value.
''' </summary>
Public Enum OsPlatforms
    Unknown = 0
    Windows = 1
    Linux = 2
    OSX = 3
End Enum
