' Holds the outcome of one join check: a message, a result type, an optional duration and the
' moment the object was created.
Imports Sydadex.Sql

Public Class JoinVerification
    Implements IJoinVerification
    Public Property Message As String Implements IJoinVerification.Message
    Public Property ResultType As ExecutionResultType Implements IJoinVerification.ResultType
    Public Property [Date] As Date Implements IJoinVerification.Date

    Public Property Duration As Double? Implements IJoinVerification.Duration

    Public Sub New()
        [Date] = Now
    End Sub

    ''' <summary>
    ''' Message is only assigned when the text is non-empty, so an empty or null text leaves it
    ''' Nothing.
    ''' </summary>
    Public Sub New(msg As String, result As ExecutionResultType, duration As Double?)
        [Date] = Now
        If msg.NotIsNullOrEmpty Then
            Message = msg
        End If
        ResultType = result
        Me.Duration = duration
    End Sub
End Class
