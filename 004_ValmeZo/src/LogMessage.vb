' Holds one log entry's text and style, and stamps its Date at construction with
' SessionInformation.UniqueNow.
Imports Sydadex.Sql

<SDL("Log message", SerializationModes.Xml)>
Partial Public Class LogMessage
    Implements ILogMessage

    Public Property [Date] As Date = SessionInformation.UniqueNow
    Public Property Text As String Implements ILogMessage.Text
    Public Property TextStyle As MessageStyleEnum Implements ILogMessage.TextStyle

    Public Sub New(text As String, style As MessageStyleEnum)
        Me.Text = text
        Me.TextStyle = style
    End Sub

End Class
