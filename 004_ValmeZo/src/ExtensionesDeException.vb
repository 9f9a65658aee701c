Imports System.Net
Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Public Module ExtensionesDeException

    ''' <summary>
    ''' Logs the exception and also adds its message to the session info.
    ''' </summary>
    <Extension()>
    Public Sub ExcepcionSilenciosa(ex As Exception)
        ' Failures while recording are swallowed, so reporting an error never raises a second
        ' exception from here.
        Try
            SessionInformation.Add(ex.Message)
            ex.LogException()
        Catch e As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns a detailed message, in which the SydadexException innerException
    ''' is favored over the base exception that actually provoked the error.
    ''' </summary>
    <Extension()>
    Public Function EfectiveMessage(ex As Exception) As String
        Dim msg As New Text.StringBuilder
        ' A different relevant exception replaces this message entirely, and its own message
        ' is built the same way.
        If ex.RelevantException IsNot ex Then
            msg.AppendLine(ex.RelevantException.EfectiveMessage)
        Else
            msg.AppendLine(ex.Message)
            ' The inner message is added only when the SydadexException asks for it, separated
            ' by a blank line.
            If TypeOf ex Is SydadexException AndAlso ex.Cast(Of SydadexException).ShowInnerExceptionMessage Then
                msg.AppendLine()
                msg.AppendLine(ex.InnerException?.EfectiveMessage)
            End If
        End If
        Return msg.ToString.TrimEndWhitespaces
    End Function

    ''' <summary>
    ''' Returns a detailed message describing the exception. Includes the [AdditionalInfo] field
    ''' of the deepest SydadexException and the message and proview of the relevant Exception
    ''' </summary>
    <Extension()>
    Public Function FullMessage(ex As Exception) As String
        Return New Message(ex).FullMessage
    End Function

    ''' <summary>
    ''' Recursively browse into the exception chain and
    ''' extract the AdditionalInfo messages
    ''' </summary>
    <Extension()>
    Public Function AdditionalInfo(ex As Exception) As String
        Dim _allInfo As New Text.StringBuilder
        ' Walks the whole InnerException chain, outermost first, collecting every
        ' SydadexException's AdditionalInfo; the result is Nothing when none contributed text.
        While ex IsNot Nothing
            Dim currentInfo = ex.TryCast(Of SydadexException)?.AdditionalInfo
            If currentInfo IsNot Nothing Then
                _allInfo.AppendLine(currentInfo.AddCrLf)
            End If
            ex = ex.InnerException
        End While
        Return _allInfo.ToString.TrimAllWhitespace.NullIfEmpty
    End Function

    ''' <summary>
    ''' If the param is not null, logs it.
    ''' </summary>
    <Extension()>
    Public Sub LogException(ex As Exception)
        If ex Is Nothing Then Exit Sub
        ' The directory is created on every call, so logging still works after it has been
        ' removed.
        Dim directory = SydadexDirectories.ExceptionsDirectory
        directory.CreateIfNotExists
        ' One file per logged exception, named after the current time made filename-safe.
        Dim file = directory.Combine($"exception {ToValidFilename(Datetime.Now.Iso8601)}.txt")
        Dim entity As New ExceptionEntity(ex)
        file.WriteText(entity.SydadexSerialize)
    End Sub

    ''' <summary>
    ''' Only valid when the exception carries a response that is an HttpWebResponse.
    ''' </summary>
    <Extension()>
    Public Function StatusCode(ex As WebException) As HttpStatusCode
        Return ex.Response.Cast(Of HttpWebResponse).StatusCode
    End Function

    ''' <summary>
    ''' The exception that tells what happened, without the wrappers that reflection, tasks and
    ''' type initialisation put around it.
    ''' </summary>
    <Extension()>
    Public Function RelevantException(ex As Exception) As Exception
        Dim current = ex
        While current IsNot Nothing AndAlso current.InnerException IsNot Nothing AndAlso
              (TypeOf current Is Reflection.TargetInvocationException OrElse
               TypeOf current Is TypeInitializationException OrElse
               (TypeOf current Is AggregateException AndAlso DirectCast(current, AggregateException).InnerExceptions.Count = 1))
            current = current.InnerException
        End While
        Return current
    End Function

    ''' <summary>
    ''' The type, message and stack trace of the exception and of all its inner exceptions.
    ''' </summary>
    <Extension()>
    Public Function FullStackTrace(ex As Exception) As String
        Return ex?.ToString()
    End Function

End Module
