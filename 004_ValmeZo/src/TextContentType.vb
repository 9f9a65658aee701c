''' <summary>
''' Kinds of text content, with None as the zero default.
''' </summary>
Public Enum TextContentType
    None
    Plain
    HTML
    Markdown
End Enum
