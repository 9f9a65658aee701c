Partial Public MustInherit Class EngineAction

    ''' <summary>
    ''' handler gets each message this action logs, as it is written.
    ''' </summary>
    Public Sub AddOnNewMessageHandler(handler As Action(Of LogMessage))
        AddHandler Logger.NewMessage, handler
    End Sub

    Public Sub RemoveOnNewMessageHandler(handler As Action(Of LogMessage))
        RemoveHandler Logger.NewMessage, handler
    End Sub

End Class
