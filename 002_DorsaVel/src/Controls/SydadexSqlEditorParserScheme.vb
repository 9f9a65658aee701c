Namespace Controls
''' <summary>
''' What an editor's text is: a SydadexSQL script, or markdown whose fenced code blocks are scripts.
''' </summary>
Public Enum SydadexSqlEditorParserScheme
    SydadexSQL
    Markdown
End Enum
End Namespace
