''' <summary>
''' Kinds of registered server item, where Report is the zero default.
''' </summary>
Public Enum RegisteredServerItemKind
    Report
    Catalog
End Enum
