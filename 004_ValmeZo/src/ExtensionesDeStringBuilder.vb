Imports System.Runtime.CompilerServices
Imports System.Text

''' <summary>
''' Building plain texts: titles, underlined headings and paragraphs.
''' </summary>
Public Module ExtensionesDeStringBuilder

    ''' <summary>
    ''' The line and, below it, as many dashes as it has characters.
    ''' </summary>
    <Extension()>
    Public Function AppendLineUnderlined(sb As StringBuilder, text As String) As StringBuilder
        Return sb.AppendLine(text.Underlined())
    End Function

    ''' <summary>
    ''' A title: the line between two lines of equal signs as long as it is.
    ''' </summary>
    <Extension()>
    Public Function AppendTitleLine(sb As StringBuilder, text As String) As StringBuilder
        Dim rule = New String("="c, If(text, String.Empty).Length)
        Return sb.AppendLine(rule).AppendLine(text).AppendLine(rule)
    End Function

    ''' <summary>
    ''' The text followed by an empty line.
    ''' </summary>
    <Extension()>
    Public Function AppendParagraph(sb As StringBuilder, text As String) As StringBuilder
        Return sb.AppendLine(text).AppendLine()
    End Function

End Module
