' Runs a series of statements, set through the constructor or Sentences, as engine actions on the
' caller's engine.
Imports Sydadex.Sql

''' <summary>
''' Ejecuta una serie de sentencias especificadas como parámetro.
''' </summary>
<Sql.SDL("EXECUTE SENTENCES")>
<Sql.Category("Ejecución")>
<Sql.SerializationPriority(Sql.SerializationPriorities.ActionsAndFunctions)>
Public Class ExecuteStatementsAction : Inherits EngineAction

    Property Sentences As IEnumerable(Of Sql.IStatement)

    Public Sub New()

    End Sub

    Public Sub New(sentences As IEnumerable(Of Sql.IStatement))
        Me.Sentences = sentences
    End Sub

    Public Overrides Sub Invoke(engine As EngineContext)
        ' ToList converts every statement before any runs, so a statement that fails to convert
        ' stops the batch before anything executes.
        Sentences.Select(Function(stm) stm.ConvertTo(Of EngineAction)).ToList.Execute(engine)
    End Sub

End Class
