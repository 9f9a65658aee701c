Imports Sydadex.Sql

Namespace Controls
''' <summary>
''' A block of an editor's script: its code, the editor line it starts at and the line of the caret,
''' and the statements the code parses to (read once; Nothing when it parses to none or fails).
''' </summary>
Public Class CodeBlock

    Public ReadOnly Property Code As String
    Public ReadOnly Property StartIndex As Integer
    Public ReadOnly Property CurrentLine As Integer

    Private _Instructions As List(Of IStatement)
    Private Generated As Boolean

    Public Sub New(code As String, startIndex As Integer, currentLine As Integer)
        Me._Code = code
        Me._StartIndex = startIndex
        Me._CurrentLine = currentLine
    End Sub

    Public ReadOnly Property Instructions As IEnumerable(Of IStatement)
        Get
            If Not Generated Then
                Generated = True
                Try
                    _Instructions = GenerateInstructions()?.ToList
                Catch ex As Exception
                    _Instructions = Nothing
                End Try
                If _Instructions IsNot Nothing AndAlso _Instructions.Count = 0 Then _Instructions = Nothing
            End If
            Return _Instructions
        End Get
    End Property

    ''' <summary>
    ''' The statements of the code, parsed as SydadexSQL.
    ''' </summary>
    Protected Overridable Function GenerateInstructions() As IEnumerable(Of IStatement)
        If String.IsNullOrWhiteSpace(Code) Then Return Nothing
        Return Code.ToStatements()
    End Function

End Class
End Namespace
