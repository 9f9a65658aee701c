''' <summary>
''' The message an action writes when one of its SQL requests starts running, so whoever follows
''' the log can show the SQL while it runs.
''' </summary>
Public Class StartsSqlExecutionLogMessage
    Inherits LogMessage

    Public Sub New()
        MyBase.New(Language.Literals.ExecutingTheQuery, MessageStyleEnum.Informative)
    End Sub

End Class
