Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Where a statement or a name lies in its script: offsets and 1-based lines and columns.
    ''' </summary>
    Public Class Location
        ''' <summary>
        ''' Start is a zero-based character offset into the script text and Length is the number of
        ''' characters covered.
        ''' </summary>
        Public Property Start As Integer
        Public Property Length As Integer
        Public Property LineNumber As Integer
        Public Property Column As Integer
        Public Property EndLine As Integer
        Public Property EndColumn As Integer
        ''' <summary>The script file the statement lies in; Nothing for text read from no file.</summary>
        Public Property File As IO.FileInfo

        ''' <summary>
        ''' End is exclusive, the offset just past the last character: Start 4 and Length 3 give 7.
        ''' </summary>
        Public ReadOnly Property [End] As Integer
            Get
                Return Start + Length
            End Get
        End Property

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Both positions are counted from text; the end line and column describe the position just
        ''' after the covered span.
        ''' </summary>
        Public Sub New(text As String, start As Integer, length As Integer)
            Me.Start = start
            Me.Length = length
            Dim p = LineAndColumn(text, start)
            LineNumber = p.Item1 : Column = p.Item2
            Dim q = LineAndColumn(text, start + length)
            EndLine = q.Item1 : EndColumn = q.Item2
        End Sub

        Friend Shared Function LineAndColumn(text As String, offset As Integer) As Tuple(Of Integer, Integer)
            Dim line = 1, col = 1
            If text IsNot Nothing Then
                For i = 0 To Math.Min(offset, text.Length) - 1
                    If text(i) = vbLf Then
                        line += 1 : col = 1
                    Else
                        col += 1
                    End If
                Next
            End If
            Return Tuple.Create(line, col)
        End Function

        Public Overrides Function ToString() As String
            Return $"({LineNumber},{Column})"
        End Function
    End Class
End Namespace
