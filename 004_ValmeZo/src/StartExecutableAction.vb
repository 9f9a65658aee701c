' Runs an executable with a fixed list of string parameters, waits for it to exit and keeps its
' standard output in Result. Single quotes in the path and the parameters become double quotes
' before launch. A missing file raises FileNotFoundException.
Imports System.IO
Imports System.Text
Imports Sydadex.Sql

Public Class StartExecutableAction
    Inherits EngineAction

    Public Property Result As String

    Private ReadOnly Executable As FileInfo
    Private ReadOnly Params As IEnumerable(Of String)

    Public Sub New(executable As FileInfo, params As IEnumerable(Of String))
        Me.Executable = executable
        Me.Params = params
    End Sub

    Public Overrides Sub Invoke(engine As EngineContext)
        Dim par = Join(" ", Params)
        Dim app = Executable.FullName
        ' Lets callers quote with single quotes: 'a b' reaches the program as "a b".
        par = par.Replace("'", """")
        app = app.Replace("'", """")
        If Not Executable.ExistsNow Then Throw New FileNotFoundException(Executable.FullName)

        Dim s = $"{app.EntrecomillaDoble} {par}"
        Logger.WriteLine(s)
        Trace.WriteLine(s)
        Using p As New Process
        p.StartInfo.UseShellExecute = False
        p.StartInfo.RedirectStandardOutput = True
        p.StartInfo.CreateNoWindow = True
        p.StartInfo.RedirectStandardError = False
        p.StartInfo.FileName = app
        p.StartInfo.Arguments = par

        p.Start()
        Dim sb As New StringBuilder
        ' Output is read line by line until the stream ends, before waiting for exit. Standard
        ' error is not redirected.
        Dim line As String = p.StandardOutput.ReadLine()
        While (line IsNot Nothing)
            sb.AppendLine(line)
            line = p.StandardOutput.ReadLine()
        End While
        Dim err = sb.ToString()

        p.WaitForExit()

        ' Result gets every output line, each ending in a line break. It is empty when the program
        ' writes nothing.
        Me.Result = err
        End Using


    End Sub

End Class
