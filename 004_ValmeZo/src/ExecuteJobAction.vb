' Runs a job file. Its one sub-action is the EngineAction deserialized from File, and Invoke
' executes the sub-actions on the caller's engine.
Imports System.IO
Imports ValmeZo.Language
Imports Sydadex.Sql

''' <summary>
''' Ejecuta un archivo DNF.
''' </summary>
<Sql.SDL("EXECUTE JOB")>
<Sql.Category("Ejecución")>
Public Class ExecuteJobAction : Inherits EngineAction

    Property File As FileInfo

    Public Overrides Sub Invoke(engine As EngineContext)
        SubActions.Execute(engine)
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format(Literals.ExecuteParameterBetweenQuotes, File.Name)
    End Function

    Protected Overrides Iterator Function CreateActions() As IEnumerable(Of EngineAction)
        ' Being an iterator, this reads File only when its result is enumerated, not when File is
        ' set.
        Yield File.SydadexDeserialize(Of EngineAction)()
    End Function

End Class
