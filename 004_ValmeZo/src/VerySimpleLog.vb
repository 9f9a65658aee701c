''' <summary>
''' Keeps each log line in memory; Send passes all lines so far, joined, with the subject to
''' TrySendMessageSydadex, without clearing them.
''' </summary>
Public Class VerySimpleLog
    Inherits Sql.SimpleLog

    Sub New()
    End Sub

    Private items As New List(Of String)
    Public Overrides Sub WriteLog(text As String)
        items.Add(text)
    End Sub

    Public Sub Send(subject As String)
        Statics.AwsAmazon.TrySendMessageSydadex(subject, items.JoinLines, Nothing)
    End Sub

End Class
