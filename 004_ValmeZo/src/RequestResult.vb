''' <summary>
''' Carries a request outcome as an untyped data object plus a message.
''' </summary>
Public Class RequestResult
    Implements IRequestResult

    Public Property Data As Object Implements IRequestResult.Data

    Public Property Message As String Implements IRequestResult.Message
End Class
