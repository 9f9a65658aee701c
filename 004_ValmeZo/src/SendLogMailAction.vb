' Emails a finished job's log by delegating to SendMailAction. The subject is the job name plus
' the error or OK mark, chosen by the main action's IsError. The recipients come from the job's
' SendLogTo. The body is the job's log content, extended with saved-log information and any issue
' URL when the final action provides them.
Imports System.Text
Imports Crono.Sql


Public Class SendLogMailAction
    Inherits EngineAction

    Private ReadOnly Job As JobAction
    Private ReadOnly JobFinalAction As JobFinalAction

    Public Sub New(final As JobFinalAction)
        JobFinalAction = final
        Job = final.Job
    End Sub

    Public Overrides Sub Invoke(engine As EngineContext)
        Dim isError = Job.MainAction.IsError
        Dim logFile = Job.LogFile(engine)
        ' A missing log file only writes a notice, and the mail is still sent.
        If logFile Is Nothing Then Logger.WriteLine(Language.Literals.ThisLogHasNotBeenSaved)
        Dim subject = Job.Name
        If isError Then subject += Job.ErrorMark Else subject += Job.OkMark
        Dim mailAction As New SendMailAction With {
            .ToAddresses = Job.SendLogTo,
            .Subject = subject.ToExpression(Of String)(),
            .Content = ActualLogContent(engine)}
        Execute(mailAction, engine)
    End Sub

    Private Function ActualLogContent(engine As EngineContext) As IExpression(Of String)
        Dim infoLogSaved = Me.JobFinalAction.LogSavedInfo
        ' With no saved-log info, the log content expression is passed on unevaluated for
        ' SendMailAction to evaluate. Otherwise it is evaluated here and merged into a constant
        ' expression.
        If infoLogSaved Is Nothing Then
            Return Job.LogContent
        Else
            ' Concatenamos el contenido del LogContent de la tarea con la información aportada por LogSavedInfo
            Dim sb As New StringBuilder
            sb.AppendLine(Job.LogContent.Evaluate(engine))
            sb.AppendLine()
            sb.AppendLine()
            sb.AppendLine(infoLogSaved)
            ' The issue line is added only when the job has a final action and that action has an
            ' issue URL.
            Dim issueUrl = Job.FinalAction?.IssueUrl
            If issueUrl IsNot Nothing Then sb.AppendLine($"{Language.Literals.IssueCreatedColon} {issueUrl}")
            Return sb.ToString.ToExpression(Of String)()
        End If
    End Function

    Public Overrides Function ToString() As String
        ' A null SendLogTo lists as empty instead of failing.
        Return String.Format(Language.Literals.SendEmailParameterBetweenParentheses, String.Join(", ", Job.SendLogTo.EmptyIfNull))
    End Function

End Class
