''' <summary>
''' Stores an exception as a record holding an id, the time it was captured, and its short and full
''' messages. The parameterless constructor leaves every field empty.
''' </summary>
Public Class ExceptionEntity
    Implements IException

    Public Sub New()
    End Sub

    Public Sub New(ex As Exception)
        Me.Date = Now
        Me.Message = ex.Message
        Me.FullMessage = ex.FullMessage()
    End Sub

    Public Property ExceptionId As Integer Implements IException.ExceptionId

    Public Property [Date] As DateTime Implements IException.Date

    Public Property Message As String Implements IException.Message

    Public Property FullMessage As String Implements IException.FullMessage

End Class
