Imports System.Collections.Concurrent

Public MustInherit Class ParallelWhile : Implements Sydadex.Sql.IStatic

    ' Lee los Elementos de una lista. Conforme se leen se borran.
    ' Si llega más tarde más items, se vuelven a leer (ojo que aunque llegue un item no procesado y se añada 
    ' a la lista, si ha dado su última vuelta el bucle, ese ítem no se leerá.
    Public Shared Sub WhileList(Of T)(ByVal source As ConcurrentStack(Of T), ByVal action As Action(Of T))
        ' Holds items still being processed, so the loop keeps going while an action runs and may
        ' push new items onto source.
        Dim PopbackList As New ConcurrentBag(Of T)

        Parallel.ForEach(IterateUntil(
                             Function() source.Count > 0 OrElse PopbackList.Count > 0),
                         Sub(ignoredBoolean)
                             Dim CurrentProducto As T = Nothing

                             If source.TryPop(CurrentProducto) Then
                                 PopbackList.Add(CurrentProducto)
                                 action(CurrentProducto)
                                 ' ConcurrentBag.TryTake removes some item, not necessarily this
                                 ' one. Only the count matters here.
                                 PopbackList.TryTake(CurrentProducto)
                             End If
                         End Sub)
    End Sub

    ' Convert a boolean-returning delegate into an IEnumerable(Of Boolean) that yields while the condition holds
    Private Shared Iterator Function IterateUntil(ByVal condition As Func(Of Boolean)) As IEnumerable(Of Boolean)
        ' Re-evaluated each time Parallel.ForEach asks for the next element. Passes that find
        ' nothing to pop do nothing.
        Do While condition()
            Yield True
        Loop
    End Function

End Class
