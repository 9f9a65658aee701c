Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Writes to the console of the command-line tools, in colour where it tells something
    ''' (errors in red on the error output, titles in yellow, commands in white).
    ''' </summary>
    Public MustInherit Class ConsoleOutput
        Implements IStatic

        Private Shared ReadOnly Lock As New Object

        Public Shared Sub WriteLine(text As String)
            SyncLock Lock
                Console.Out.WriteLine(text)
            End SyncLock
        End Sub

        Public Shared Sub WriteLineError(text As String)
            WriteColored(Console.Error, ConsoleColor.Red, text)
        End Sub

        Public Shared Sub WriteLineYellow(text As String)
            WriteColored(Console.Out, ConsoleColor.Yellow, text)
        End Sub

        Public Shared Sub WriteLineWhite(text As String)
            WriteColored(Console.Out, ConsoleColor.White, text)
        End Sub

        Private Shared Sub WriteColored(writer As IO.TextWriter, color As ConsoleColor, text As String)
            SyncLock Lock
                Dim previous = Console.ForegroundColor
                Console.ForegroundColor = color
                Try
                    writer.WriteLine(text)
                Finally
                    Console.ForegroundColor = previous
                End Try
            End SyncLock
        End Sub

    End Class

End Namespace
