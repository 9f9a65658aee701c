Imports ValmeZo
Imports Sydadex.Sql

Public Class MarkdownConverter
    Implements IStatic
    Implements IMarkdownConverter

    Private Function MarkDownTransform(markdownText As String, uriResolver As Func(Of String, String)) As String Implements IMarkdownConverter.MarkDownTransform
        ' The resolver rewrites the address of every link and image before the HTML is written.
        ' Pipe tables are read, as the table blocks of markdown templates (MarkdownTable) write them.
        Dim pipeline = Markdig.MarkdownExtensions.UsePipeTables(New Markdig.MarkdownPipelineBuilder()).Build()
        Dim document = Markdig.Markdown.Parse(If(markdownText, String.Empty), pipeline)
        If uriResolver IsNot Nothing Then
            For Each link In Markdig.Syntax.MarkdownObjectExtensions.Descendants(Of Markdig.Syntax.Inlines.LinkInline)(document)
                If link.Url IsNot Nothing Then link.Url = uriResolver(link.Url)
            Next
        End If
        ' Trailing whitespace, such as the final newline, is trimmed.
        Return Markdig.Markdown.ToHtml(document, pipeline).TrimEnd()
    End Function

End Class
