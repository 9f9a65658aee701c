Imports System.Runtime.CompilerServices
Imports DorsaVel.Controls

Partial Public Module ExtensionesDeString

    ''' <summary>
    ''' The fenced code block (between ``` lines) of a markdown text that holds the given position
    ''' (Y: the line, from 0); Nothing outside every block.
    ''' </summary>
    Public Function FindMarkdownCodeBlockAt(markdown As String, position As System.Drawing.Point) As CodeBlock
        Dim lines = If(markdown, String.Empty).Replace(vbCrLf, vbLf).Split(ChrW(10))
        Dim openLine = -1
        For index = 0 To lines.Length - 1
            If Not lines(index).TrimStart.StartsWith("```") Then Continue For
            If openLine < 0 Then
                openLine = index
            Else
                If position.Y > openLine AndAlso position.Y < index Then
                    Dim code = String.Join(vbCrLf, lines.Skip(openLine + 1).Take(index - openLine - 1))
                    Return New CodeBlock(code, openLine + 1, position.Y - openLine - 1)
                End If
                openLine = -1
            End If
        Next
        Return Nothing
    End Function

End Module
