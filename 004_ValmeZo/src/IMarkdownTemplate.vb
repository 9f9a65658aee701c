''' <summary>
''' Turns an object of a markdown code block (a table, a chart...) into the HTML or markdown text
''' that replaces the block. Registered by block name in MarkdownOptions.CodeTemplates.
''' </summary>
Public Interface IMarkdownTemplate

    Function GetMarkdown(obj As ObjectData, engine As EngineContext) As String

End Interface
