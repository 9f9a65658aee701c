''' <summary>
''' Reports an operation's outcome as a message, an optional exception and a result type. Both
''' exception constructors mark the result as Error, and IsCorrect is true only for Correct.
''' </summary>
Public Class ExecutionResult

    Public Property Message As String

    Public Property Exception As Exception

    Public Property ResultType As ExecutionResultType

    Public Sub New(message As String, ex As Exception)
        Me.Message = message
        Me.Exception = ex
        Me.ResultType = ExecutionResultType.Error
    End Sub

    Public Sub New(ex As Exception)
        Me.Exception = ex
        Me.ResultType = ExecutionResultType.Error
    End Sub

    Public Sub New(message As String, resultType As ExecutionResultType)
        Me.Message = message
        Me.ResultType = resultType
    End Sub

    Public Function IsCorrect() As Boolean
        Return Me.ResultType = ExecutionResultType.Correct
    End Function

End Class
