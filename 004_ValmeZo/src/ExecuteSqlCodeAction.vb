Imports System.ComponentModel
Imports ValmeZo.Language
Imports Sydadex.Sql

''' <summary>
''' Esta acción ejecuta una consulta, una secuencia de sentencias y hasta varios archivos DNF escritos secuencialmente, incluyéndolos con un 'File.dnf {'.
''' </summary>
<Sql.SDL("EXECUTE SQL")>
<Sql.Category("Ejecución")>
Public Class ExecuteSqlCodeAction : Inherits EngineAction

    Property Code As IEnumerable(Of Sql.IStatement)

    Public Sub New()

    End Sub

    Public Overrides Sub Invoke(engine As EngineContext)
        If Code Is Nothing Then Throw New ArgumentNullException(Literals.NullSydadexSqlCodeToExecuteExceptionMessage)
        ' Every element must convert to ScriptNode. Any other statement type fails the loop with
        ' an InvalidCastException.
        For Each stm As ScriptNode In Code
            ' Values are applied to each statement just before it runs, not to all of them up
            ' front.
            Dim stmText = engine.ApplyValues(stm)
            Call New ExecuteNonQueryAction(stmText).Execute(engine)
        Next
    End Sub

End Class
