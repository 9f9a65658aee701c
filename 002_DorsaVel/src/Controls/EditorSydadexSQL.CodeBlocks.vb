Imports System.Windows
Imports Sydadex.Sql

Namespace Controls
Partial Public Class EditorSydadexSQL

    Public Shared ReadOnly ParserSchemeProperty As DependencyProperty = DependencyProperty.Register("ParserScheme",
        GetType(SydadexSqlEditorParserScheme), GetType(EditorSydadexSQL), New PropertyMetadata(SydadexSqlEditorParserScheme.SydadexSQL))

    ''' <summary>
    ''' What the text is: a script, or markdown whose fenced code blocks are scripts.
    ''' </summary>
    Public Property ParserScheme As SydadexSqlEditorParserScheme
        Get
            Return GetValue(ParserSchemeProperty)
        End Get
        Set(value As SydadexSqlEditorParserScheme)
            SetValue(ParserSchemeProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The commands on the statements of a block: those of its only statement, or one sub-menu per
    ''' statement (captioned with its first line) when it has several.
    ''' </summary>
    Protected Function GetCodeBlockCommands(block As CodeBlock) As IEnumerable(Of Comando)
        Dim statements = If(block?.Instructions, Enumerable.Empty(Of IStatement)).ToList
        If statements.Count = 1 Then Return GetInstructionCommands(statements.Single, block).ToList
        Return statements.Select(Function(i) New Comando(FirstLineOf(i), GetInstructionCommands(i, block).ToList)).ToList
    End Function

    Private Shared Function FirstLineOf(i As IStatement) As String
        Dim text = If(i.SydadexSql, String.Empty).Trim
        Dim lineEnd = text.IndexOfAny({ChrW(13), ChrW(10)})
        Return If(lineEnd < 0, text, text.Substring(0, lineEnd))
    End Function

    ''' <summary>
    ''' The commands on one statement of a block; here its text can be copied. Editors that can run
    ''' statements add theirs.
    ''' </summary>
    Protected Overridable Iterator Function GetInstructionCommands(i As IStatement, containerCodeBlock As CodeBlock) As IEnumerable(Of Comando)
        Yield New Comando(ValmeZo.Language.Literals.Copy, Sub() Clipboard.SetText(i.SydadexSql))
    End Function

End Class
End Namespace
