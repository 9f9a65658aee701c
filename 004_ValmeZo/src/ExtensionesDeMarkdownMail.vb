Imports System.IO
Imports System.Runtime.CompilerServices

Public Module ExtensionesDeMarkdownMail

    ''' <summary>
    ''' A markdown file whose YAML header names the recipients (To) and the Subject: one that
    ''' SendMarkdownMailAction can send.
    ''' </summary>
    <Extension>
    Public Function IsMarkdownMail(file As FileInfo) As Boolean
        If Not file.IsMarkdown OrElse Not file.Exists Then Return False
        Dim header = IO.File.ReadAllText(file.FullName).YamlHeader
        If header Is Nothing Then Return False
        Dim fields = header.YamlHeaderToYamlDictionary
        Return fields.ContainsKey("To") AndAlso fields.ContainsKey("Subject")
    End Function

End Module
