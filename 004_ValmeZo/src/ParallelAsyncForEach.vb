' Runs an async action over a sequence in batches of at most maxDegreeOfParallelism items,
' awaiting each whole batch before starting the next. With 40 items and the default of 15, the
' batches are 15, 15 and 10.
Imports System.Collections.Concurrent

Public MustInherit Class ParallelAsyncForEach : Implements Sydadex.Sql.IStatic

    Public Shared Async Function ForEach(Of T)(source As IEnumerable(Of T), action As Func(Of T, Task), Optional maxDegreeOfParallelism As Integer = 15) As Task

        Dim allList = source.ToList

        Do While allList.Count > 0
            Dim subList = allList.Take(maxDegreeOfParallelism)
            Await Task.WhenAll(subList.Select(Function(item) action(item)))
            allList = allList.Skip(maxDegreeOfParallelism).ToList
        Loop
    End Function

End Class
