''' <summary>
''' Turns markdown text into a string, given a function that maps URI strings.
''' </summary>
Public Interface IMarkdownConverter
    Function MarkDownTransform(markdownText As String, uriResolver As Func(Of String, String)) As String
End Interface
