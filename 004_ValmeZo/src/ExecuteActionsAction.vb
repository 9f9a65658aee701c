Imports ValmeZo.Language
Imports Sydadex.Sql

<Sql.SDL("EXECUTE ACTIONS")>
<Sql.Category("Ejecución")>
Public Class ExecuteActionsAction : Inherits EngineAction

    Property Name As String
    Property Actions As IEnumerable(Of EngineAction)

    Property ParallelExecution As Boolean = False

    Protected Overrides Function CreateActions() As IEnumerable(Of EngineAction)
        ' ToList takes a snapshot of Actions when the sub-actions are built; no Actions (an empty
        ' JOB) gives no sub-actions.
        Return Actions.EmptyIfNull.ToList
    End Function

    Public Overrides Function ToString() As String
        If Name.IsNullOrEmpty Then
            If ParallelExecution Then
                Return String.Format(Literals.ParallelExecutionParenthesesParameterActions, SubActions.Count)
            Else
                Return String.Format(Literals.SequentialExecutionParenthesesParameterActions, SubActions.Count)
            End If
        Else
            Return Name
        End If
    End Function

    Public Overrides Sub Invoke(engine As EngineContext)
        ' Sequential mode runs the sub-actions in order on the caller's context. Parallel mode
        ' gives no ordering between them.
        If ParallelExecution = False Then
            SubActions.Execute(engine)
        Else
            Logger.WriteLine(Literals.StartsParallelExecutionOfNumberSignBulks.ReplaceNumeral(SubActions.Count))
            ' Parallel.ForEach blocks until every branch finishes, so the end message follows all
            ' of them. A failing branch surfaces as an AggregateException, and then the end
            ' message is not written.
            ' The branches join this action's call tree (and so its log) before they run.
            CalledActions.AddRange(SubActions())
            Parallel.ForEach(SubActions(),
                    Sub(a)
                        ' Each branch runs on a context of its own with the caller's settings,
                        ' and the default ones where the caller has none, not on engine itself.
                        Dim engineParallel As New EngineContext
                        engineParallel.FillWith(engine)
                        engineParallel.FillWith(Config.Common.Environment)
                        a.Execute(engineParallel)
                    End Sub
            )
            Logger.WriteLine(Literals.ParallelExecutionEnds)
        End If
    End Sub

End Class
