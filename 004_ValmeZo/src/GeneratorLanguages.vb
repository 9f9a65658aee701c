''' <summary>
''' Two generator languages; VisualBasic, value 0, is the default.
''' </summary>
Public Enum GeneratorLanguages
    VisualBasic
    TypeScript
End Enum
