''' <summary>
''' An artifact whose documentation text can be checked, read and written.
''' </summary>
Public Interface IDocumentable
    Inherits IArtifactBase
    Function IsDocumented() As Boolean
    Function ReadDocumentation() As String
    Sub WriteDocumentation(text As String)
End Interface
