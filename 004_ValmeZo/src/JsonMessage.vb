''' <summary>
''' Wraps a single text message in an object with one Message property.
''' </summary>
Public Class JsonMessage
    Public Property Message As String

    Public Sub New()
    End Sub

    Public Sub New(msg As String)
        Me.Message = msg
    End Sub
End Class
