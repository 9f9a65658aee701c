Imports ValmeZo
Imports Sydadex.Sql

Public Class MarkdownConverter
    Implements IStatic
    Implements IMarkdownConverter

    Private Function MarkDownTransform(markdownText As String, uriResolver As Func(Of String, String)) As String Implements IMarkdownConverter.MarkDownTransform
        ' Cloned so that setting the resolver leaves the shared default settings untouched.
        Dim settings = CommonMark.CommonMarkSettings.Default.Clone()
        If uriResolver IsNot Nothing Then
            settings.UriResolver = uriResolver
        End If
        ' Trailing whitespace, such as the final newline, is trimmed.
        Return CommonMark.CommonMarkConverter.Convert(markdownText, settings).TrimEnd()
    End Function

End Class
