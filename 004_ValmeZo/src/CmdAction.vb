Imports Sydadex.Sql

<category("Ejecución"), SDL("CMD")>
Public Class CmdAction
    Inherits EngineAction

    'Ejecuta un programa con los argumentos dados

    Public Property File As IO.FileInfo

    Public Property Arguments As IEnumerable(Of String)

    ' Read from a job's SDL: CMD (FILE 'sh' ARGUMENTS ('-c', 'echo')).
    Public Sub New()
    End Sub

    Sub New(cmd As CmdStatement)

        ' The executable is resolved once, when the step is built, rather than each time the
        ' step runs.
        Me.File = Files.FindExecutable(cmd.FileName)

        Me.Arguments = cmd.Arguments

    End Sub
    Public Overrides Sub Invoke(engine As EngineContext)

        ' An argument with spaces stays one argument of the program.
        Me.File.Start(Arguments.EmptyIfNull.Select(Function(a) If(a.Contains(" "), a.EntrecomillaDoble, a)), engine)

    End Sub


End Class
