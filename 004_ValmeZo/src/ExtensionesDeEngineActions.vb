' Runs EngineAction items against an EngineContext: one at a time, in sequence with cancellation,
' or in parallel.
Imports System.Collections.Concurrent
Imports System.Net.Mail
Imports System.Threading.Tasks
Imports Sydadex.Sql

Public Module ExtensionesDeEngineActions
    <Runtime.CompilerServices.Extension>
    Public Sub TryExecute(action As EngineAction, engine As EngineContext)
        [Try](Sub() engine.Execute(action))
    End Sub
    <Runtime.CompilerServices.Extension>
    Public Sub Execute(action As EngineAction, engine As EngineContext)
        engine.Execute(action)
    End Sub
    <Runtime.CompilerServices.Extension>
    Public Sub ExecuteDefault(action As EngineAction)
        ' DirectCast throws if the configured environment is not an EngineContext.
        action.Execute(DirectCast(Config.Common.Environment, EngineContext))
    End Sub
    <System.Runtime.CompilerServices.Extension>
    Public Sub Execute(actions As IEnumerable(Of EngineAction), engine As EngineContext)
        Dim canceled As Boolean = False
        ' ToList takes a snapshot of the sequence first; once an action reports IsCanceled, every
        ' later action is skipped.
        For Each action In actions.ToList
            If Not canceled Then
                action.Execute(engine)
                canceled = action.IsCanceled
            End If
        Next
    End Sub
    <Runtime.CompilerServices.Extension>
    Public Sub ExecuteParallel(actions As IEnumerable(Of EngineAction), engine As EngineContext)
        ' Each action gets its own new context with only Connection copied from engine; the order
        ' is unspecified and IsCanceled is not checked.
        Parallel.ForEach(actions,
           Sub(action As EngineAction)
               action.Execute(New EngineContext With {
                       .Connection = engine.Connection
               })
           End Sub
        )
    End Sub
End Module
