' Runs an external executable without a window, passing Arguments joined by spaces. Each
' standard-output line is copied into the log as it arrives. The exit code is then compared with
' ExpectedExitCode, which defaults to 0. A mismatch only writes error messages and does not throw.
' Description only changes ToString.
Imports System.IO
Imports Crono.Sql


<SDL("SHELL COMMAND")>
<Category("Sistema")>
Public Class ShellCommandAction
    Inherits EngineAction

    Public Property Description As String
    Public Property Executable As FileInfo
    Public Property Arguments As IEnumerable(Of String)
    Public Property ExpectedExitCode As Integer = 0

    Public Function ExecutionArgument() As String
        ' Arguments are joined with single spaces and no quoting, e.g. {"-f", "a b"} becomes "-f a
        ' b", which the process sees as three arguments.
        Return If(Arguments Is Nothing, Nothing, String.Join(" ", Arguments))
    End Function

    Public Overrides Sub Invoke(engine As EngineContext)
        ' The executable's existence is checked before starting, so a missing file fails with its
        ' full path.
        If Not Executable.ExistsNow Then Throw New FileNotFoundException(Executable.FullName)
        Using proc As New Process()
        proc.StartInfo.UseShellExecute = False
        proc.StartInfo.RedirectStandardOutput = True
        ' Standard error is not redirected, so it goes to the parent's error stream and does not
        ' reach the log.
        proc.StartInfo.RedirectStandardError = False
        proc.StartInfo.CreateNoWindow = True
        proc.StartInfo.FileName = Executable.FullName
        proc.StartInfo.Arguments = ExecutionArgument()
        Logger.WriteLine($"""{Executable.FullName}"" {ExecutionArgument()}", MessageStyleEnum.Important)
        proc.Start()
        ' Output is read until end of stream before WaitForExit, which avoids a deadlock when the
        ' child fills the pipe buffer.
        Dim stdOutput = proc.StandardOutput.ReadLine()
        While stdOutput IsNot Nothing
            Logger.WriteLine(stdOutput)
            stdOutput = proc.StandardOutput.ReadLine
        End While
        proc.WaitForExit()
        Logger.WriteLine($"Process exit code: {proc.ExitCode}")
        ' An unexpected exit code does not fail the action, and only the logged messages change.
        If ExpectedExitCode = proc.ExitCode Then
            Logger.WriteLine(Language.Literals.ExecutionComplete, MessageStyleEnum.Important)
        Else
            Logger.WriteLine($"Process ExpectedExitCode: {ExpectedExitCode}", MessageStyleEnum.Error)
            Logger.WriteLine(Language.Literals.ExecutionCompleteWithUnexpectedExitCode, MessageStyleEnum.Error)
        End If
        End Using
    End Sub

    Public Overrides Function ToString() As String
        If Description Is Nothing Then Return MyBase.ToString() Else Return $"{MyBase.ToString()}: {Description}"
    End Function

End Class
