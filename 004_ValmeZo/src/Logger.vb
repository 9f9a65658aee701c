' Collects log messages in memory. Every write overload ends in WriteLine(LogMessage), which
' echoes to the console when the shared IsConsole flag is set, appends to Messages and then raises
' NewMessage. WriteInTempFile is separate: it writes raw text to a new file in the engine's log
' directory.
Imports Sydadex.Sql
Imports System.Threading

Public Class Logger

    ' SOLO USADO EN LA CONSOLA PARA DAR MENSAJES POR PANTALLA
    Public Shared Property IsConsole As Boolean = False

    ''' <summary>
    ''' The list is exposed as is, so callers can read or change the collected history.
    ''' </summary>
    Private _Messages As New List(Of LogMessage)
    Public ReadOnly Property Messages As List(Of LogMessage)
        Get
            Return _Messages
        End Get
    End Property


#Region "Novedades de este logger"


    ''' <summary>
    ''' Only the exception message is kept; the type and stack trace are dropped.
    ''' </summary>
    Public Sub WriteLine(ex As Exception)
        WriteLine(ex.Message, MessageStyleEnum.Error)
    End Sub

    Public Sub WriteError(txt As String)
        WriteLine(txt, MessageStyleEnum.Error)
    End Sub

    Public Sub WriteSuccess(txt As String)
        WriteLine(txt, MessageStyleEnum.Success)
    End Sub

    Public Sub WriteLine(text As String)
        WriteLine(text, MessageStyleEnum.Informative)
    End Sub

    Public Sub WriteLine(text As String, style As MessageStyleEnum)
        WriteLine(New LogMessage(text, style))
    End Sub

    Friend Sub WriteLine(message As LogMessage)
        If IsConsole Then
            WriteConsole(message)
        End If

        ' The message is added before the event is raised, so handlers already find it in
        ' Messages.
        Messages.Add(message)
        RaiseEvent NewMessage(message)
    End Sub

    Private Sub WriteConsole(message As LogMessage)
        ' The current color is saved and restored after writing. Styles other than the three
        ' checked print in that color.
        Dim actualStyle = Console.ForegroundColor

        If message.TextStyle = MessageStyleEnum.Informative Then
            Console.ForegroundColor = System.ConsoleColor.White
        ElseIf message.TextStyle = MessageStyleEnum.Error Then
            Console.ForegroundColor = System.ConsoleColor.Red
        ElseIf message.TextStyle = MessageStyleEnum.Success Then
            Console.ForegroundColor = System.ConsoleColor.Green
        End If

        Console.WriteLine(message.Text)
        Console.ForegroundColor = actualStyle
    End Sub

#End Region

    Public Sub WriteInTempFile(text As String, engine As EngineContext)
        Dim logDirectory = engine.ActualLogDirectory
        If logDirectory IsNot Nothing Then
            ' Waits one second, then writes to a new random 12-character name ending in .log.
            ' Nothing is written when there is no log directory.
            Thread.Sleep(1000)
            logDirectory.Combine(Maths.CreateGuid(12) & ".log").WriteText(text)
        End If
    End Sub

End Class
