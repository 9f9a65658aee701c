' Caches one value per Uri together with the time it was created. An entry older than
' ExpirationTime seconds is dropped and rebuilt on the next lookup.
Imports System.Collections.Concurrent
Public Class UriContentDictionary

    Const ExpirationTime As Integer = 3600

    Private ReadOnly Dictionary As New ConcurrentDictionary(Of Uri, Tuple(Of Date, Object))

    Public Function GetOrAdd(Of T)(key As Uri, action As Func(Of T)) As T
        Dim entry = Dictionary.GetOrAdd(key, Function()
                                                 Return New Tuple(Of Date, Object)(Date.Now, action())
                                             End Function)
        ' An entry 3600 seconds old or older is removed, and the call recurses so that action runs
        ' again with a fresh timestamp.
        If entry.Item1.SecondsElapsed(2) < ExpirationTime Then
            Return entry.Item2
        Else
            Me.Remove(key)
            Return Me.GetOrAdd(key, action)
        End If
    End Function

    Public Sub Remove(key As Uri)
        Dim removed As Tuple(Of Date, Object) = Nothing
        Me.Dictionary.TryRemove(key, removed)
    End Sub

End Class
