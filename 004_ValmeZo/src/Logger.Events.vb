Partial Public Class Logger

    ''' <summary>
    ''' Raised with each message as it is written.
    ''' </summary>
    Public Event NewMessage As Action(Of LogMessage)

End Class
