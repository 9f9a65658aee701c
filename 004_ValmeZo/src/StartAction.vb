' Runs the external program in Filename with switches built from the Params variables, which are
' evaluated against the engine context. Standard output is captured and logged. Any text on
' standard error makes the action fail.
Imports Sydadex.Sql
Imports System.IO
Imports ValmeZo.Language

''' <summary>
''' Ejecuta un programa externo.
''' </summary>
<SDL("START")>
<Category("Sistema")>
Public Class StartAction
    Inherits EngineAction

    Public Property Filename As FileInfo

    Public Property Params As IEnumerable(Of ISqlVariable)

    ''' <summary>
    ''' Joins the switches produced by ArgumentList with single spaces.
    ''' </summary>
    Public Function Arguments(engine As EngineContext) As String
        Return Join(" ", ArgumentList(engine))
    End Function

    Public Overrides Sub Invoke(engine As EngineContext)
        Using p As New Process
            p.StartInfo.FileName = Me.Filename.FullName

            Dim s = Me.Arguments(engine)

            p.StartInfo.Arguments = s
            p.StartInfo.RedirectStandardError = True
            p.StartInfo.RedirectStandardOutput = True
            p.StartInfo.UseShellExecute = False
            p.Start()
            ' Standard error is drained meanwhile: a full error pipe would stall the program.
            Dim stdErr = p.StandardError.ReadToEndAsync()
            Dim output = p.StandardOutput.ReadToEnd()
            Dim errorText = stdErr.Result

            p.WaitForExit()
            ' Any error text throws here, even when the program finished, so the captured output
            ' is then not logged.
            If Not String.IsNullOrEmpty(errorText) Then
                Throw New SydadexException(errorText)
            End If

            Logger.WriteLine(output)

        End Using
        Logger.WriteLine(Literals.Executed)
    End Sub

    ''' <summary>
    ''' Each variable becomes a switch. A string value gives /name:value, passed through
    ''' EntrecomillaDoble when it holds a space. Any other value, Nothing included, gives a bare
    ''' /name. For example, out = "c:\tmp" yields /out:c:\tmp, and count = 3 yields /count. A name
    ''' with a space throws before it is evaluated.
    ''' </summary>
    Private Iterator Function ArgumentList(engine As EngineContext) As IEnumerable(Of String)
        If Params IsNot Nothing Then
            For Each arg In Params
                If arg.Name.Contains(" ") Then Throw New SydadexException(Literals.ParameterNameWithSpacesExceptionMessage)
                Dim value = arg.Expression.Evaluate(engine)
                If TypeOf (value) Is String Then
                    Dim s = value.ToString
                    If s.Contains(" ") Then s = s.EntrecomillaDoble
                    Yield $"/{arg.Name}:{s}"
                Else
                    Yield $"/{arg.Name}"
                End If
            Next
        End If
    End Function

End Class
