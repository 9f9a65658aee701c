Imports System.Runtime.CompilerServices

Namespace Global.Sydadex.Sql

    Partial Public Module ExtensionesDeString

        ''' <summary>
        ''' Whether any of the texts is found inside text (case-sensitive).
        ''' </summary>
        <Extension>
        Public Function ContainsAny(text As String, values As String()) As Boolean
            If text Is Nothing OrElse values Is Nothing Then Return False
            Return values.Any(Function(v) v IsNot Nothing AndAlso text.Contains(v))
        End Function

        ''' <summary>
        ''' How many characters of the text are not those of plain text: control characters other
        ''' than tabs, line breaks and form feeds, and the replacement character that bytes which
        ''' are no text become when read as text. 0 for Nothing.
        ''' </summary>
        <Extension>
        Public Function NotNormalCharsCount(text As String) As Integer
            If text Is Nothing Then Return 0
            Return text.Count(Function(c) c = ChrW(&HFFFD) OrElse (Char.IsControl(c) AndAlso Not (c = ControlChars.Tab OrElse c = ControlChars.Cr OrElse c = ControlChars.Lf OrElse c = ControlChars.FormFeed)))
        End Function

    End Module

End Namespace
