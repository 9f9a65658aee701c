' Drops a set of routines as one engine action: CreateActions turns each routine into a non-query
' action running its drop SQL, and Invoke passes each of SubActions() to the engine in turn.
Imports ValmeZo

Public Class DropMultipleRoutinesAction
    Inherits EngineAction

    Private ReadOnly Routines As IEnumerable(Of RoutineInfo)

    Sub New(routines As IEnumerable(Of RoutineInfo))
        Me.Routines = routines
    End Sub

    Public Overrides Sub Invoke(engine As EngineContext)
        For Each x In Me.SubActions()
            engine.Execute(x)
        Next
    End Sub

    Public Overrides Function ToString() As String
        ' Count() enumerates the routine sequence to put the number being dropped into the text.
        Return String.Format(Language.Literals.DeleteParameterProcedures, Me.Routines.Count())
    End Function

    Protected Overrides Iterator Function CreateActions() As IEnumerable(Of EngineAction)
        For Each item In Me.Routines
            Yield New ExecuteNonQueryAction(item.DropSql)
        Next
    End Function

End Class
