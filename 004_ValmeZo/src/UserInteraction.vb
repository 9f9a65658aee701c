' Static front end for showing messages and asking questions through an IMessageBox. The box is
' created lazily and cached in a shared field, but never under testing, where it stays Nothing
' unless something else sets it. Every Box, BoxWarning and BoxError overload builds a Message and
' passes it to Mensaje. Every question overload goes through the private Question, and all but one
' of them reduce the answer to whether it was Yes. Without a box, Info messages are at most
' traced, other messages become exceptions, and questions always throw.
Imports Crono.Sql

Public MustInherit Class UserInteraction
    Implements IStatic

    Private Shared _MessageBox As IMessageBox
    Friend Shared ReadOnly Property MessageBox As IMessageBox
        Get
            ' Creation is tried only while the field is still Nothing and never under testing. If
            ' creation yields Nothing, the next access tries again.
            If _MessageBox Is Nothing AndAlso Not CurrentDomain.IsTesting Then _MessageBox = DirectCast(GetType(IMessageBox).Create(Nothing), IMessageBox)
            Return _MessageBox
        End Get
    End Property
    Friend Shared Sub Mensaje(msg As Message)
        If MessageBox Is Nothing Then
            ' The line continuation makes this one single-line If. A non-Info message throws,
            ' carrying its text and exception. An Info message is written to Trace only under
            ' testing and is otherwise dropped.
            If msg.MessageType <> MessageType.Info Then Throw New CronoException(msg.Text, msg.Excepcion, False) _
                Else If CurrentDomain.IsTesting Then Trace.WriteLine(msg.Text, msg.MessageType.ToString)
        Else
            MessageBox.Message(msg)
        End If
    End Sub

    Private Shared Function Question(msg As Message) As QuestionResult
        ' Unlike Mensaje, questions have no fallback: with no box set, they throw even for
        ' informational questions.
        If MessageBox Is Nothing Then Throw New CronoException(Language.Literals.MessageOutputNotSet)
        Return MessageBox.Question(msg)
    End Function

    Public Shared Function BoxCancelable(msg As String) As Boolean
        ' Only a Yes answer gives True; every other QuestionResult gives False.
        Return Question(New Message(msg, MessageType.Info, True)) = QuestionResult.Yes
    End Function

    Public Shared Sub BoxWarning(msg As String)
        Mensaje(New Message(msg, MessageType.Warning))
    End Sub

    Public Shared Sub BoxError(msg As String)
        Mensaje(New Message(msg, MessageType.Error))
    End Sub
    Public Shared Sub Box(msg As String)
        Mensaje(New Message(msg, MessageType.Info))
    End Sub
    Public Shared Sub Box(msg As String, info As String)
        Mensaje(New Message(msg, MessageType.Info) With {.AdditionalInformation = info})
    End Sub
    Public Shared Sub Box(msg As String, ex As Exception)
        Mensaje(New Message(msg, ex))
    End Sub
    Public Shared Sub Box(ex As Exception)
        Mensaje(New Message(ex))
    End Sub
    Public Shared Sub Box(ex As Exception, infoExtra As String)
        Mensaje(New Message(ex) With {.AdditionalInformation = infoExtra})
    End Sub
    Public Shared Sub BoxError(ex As Exception)
        ' This passes the full stack trace as plain text to the string overload, so it is shown as
        ' an error message rather than as an exception.
        BoxError(ex.FullStackTrace)
    End Sub
    Public Shared Sub Box(exeResult As ExecutionResult)
        ' Result types other than Correct, Warning and Error show nothing. For Error, the message
        ' and exception are shown together when both exist, otherwise whichever one is present;
        ' with neither, nothing is shown.
        Select Case exeResult.ResultType
            Case ExecutionResultType.Correct
                Box(exeResult.Message)
            Case ExecutionResultType.Warning
                BoxWarning(exeResult.Message)
            Case ExecutionResultType.Error
                If exeResult.Exception IsNot Nothing AndAlso exeResult.Message IsNot Nothing Then
                    Box(exeResult.Message, exeResult.Exception)
                ElseIf exeResult.Message IsNot Nothing Then
                    BoxError(exeResult.Message)
                ElseIf exeResult.Exception IsNot Nothing Then
                    Box(exeResult.Exception)
                End If
        End Select
    End Sub
    Public Shared Sub Box(exeResult As JoinVerification)
        ' Duration is nullable. When it is Nothing, the ?. operator makes the second format
        ' argument Nothing as well.
        Dim head As String = String.Format(Language.Literals.JoinDateAndDurationOfVerificationParameters, exeResult.Date.ToLocalDateTimeString, exeResult.Duration?.Round(2))
        ' For example, a Correct result with Message "Ok" and Duration Nothing shows just "Ok",
        ' without the date header.
        If exeResult.ResultType = ExecutionResultType.Correct AndAlso exeResult.Message.IsNotNullOrEmpty AndAlso exeResult.Duration Is Nothing Then
            Box(exeResult.Message)
            Return
        End If
        Select Case exeResult.ResultType
            Case ExecutionResultType.Correct
                Box(head)
            Case ExecutionResultType.Warning
                ' Warnings and errors show the header, a blank line and then the message. A
                ' Correct result that reaches the Select shows only the header.
                BoxWarning(head & vbNewLine & vbNewLine & exeResult.Message)
            Case ExecutionResultType.Error
                BoxError(head & vbNewLine & vbNewLine & exeResult.Message)
        End Select
    End Sub

    Public Shared Function Question(lines As IEnumerable(Of String)) As Boolean
        ' The lines are joined with two line breaks each, so every line appears as its own
        ' paragraph.
        Return Question(String.Join(vbNewLine & vbNewLine, lines))
    End Function

    Public Shared Function Question(msg As String) As Boolean
        Return Question(New Message(msg, MessageType.Question)) = QuestionResult.Yes
    End Function


    Public Shared Function WarningQuestion(msg As String) As Boolean
        Return Question(New Message(msg, MessageType.WarningQuestion)) = QuestionResult.Yes
    End Function
    Public Shared Function WarningQuestion(msg As String, ex As Exception) As Boolean
        Return Question(New Message(msg, MessageType.WarningQuestion) With {.Excepcion = ex}) = QuestionResult.Yes
    End Function

    Public Shared Function PreguntaCancelable(msg As String, mostrarNo As Boolean) As Boolean
        Return Question(New Message(msg, MessageType.Question, True, mostrarNo)) = QuestionResult.Yes
    End Function

    Public Shared Function PreguntaCancelable(msg As String) As QuestionResult
        ' This returns the raw QuestionResult, so callers can tell apart the answers other than
        ' Yes, which the Boolean overload merges into False.
        Return Question(New Message(msg, MessageType.Question, True))
    End Function
    Public Shared Function TryHandlingErrorMessages(Of T)(f As Func(Of T)) As T
        Try
            Return f.Invoke
        Catch ex As Exception
            Box(ex)
            ' After showing the exception, this returns the default of T, so a caller cannot tell
            ' a failure from a function that returned that default.
            Return Nothing
        End Try
    End Function
    Public Shared Function TryHandlingErrorMessages(action As Action) As Boolean
        Try
            action.Invoke
            Return True
        Catch ex As Exception
            Box(ex)
            Return False
        End Try
    End Function

End Class
