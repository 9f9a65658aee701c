''' <summary>
''' A file location that writes text itself (its own encoding, through an engine when it needs
''' credentials) and knows whether it may be written.
''' </summary>
Public Interface IFileLocationFileWritable
    Inherits IFileLocation

    Sub WriteText(content As String, Optional engine As EngineContext = Nothing)

    Property IsReadOnly As Boolean

End Interface
