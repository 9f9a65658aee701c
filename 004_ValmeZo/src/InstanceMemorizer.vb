' Caches computed values under the calling member's name, either in one shared dictionary or in a
' separate dictionary per instance of T. The first call for a key runs the factory and stores its
' result; later calls return the stored object.
Imports System.Collections.Concurrent
Imports System.Runtime.CompilerServices
Imports Crono.Sql
Imports Microsoft.AspNetCore.Http

Public MustInherit Class InstanceMemorizer(Of T)
    Implements IStatic

    Private Shared SharedDic As New ConcurrentDictionary(Of String, Object)
    Private Shared DicInstances As New ConcurrentDictionary(Of T, ConcurrentDictionary(Of String, Object))

    Protected Sub New()
    End Sub


    Public Shared Function GetOnce(action As Func(Of Object), <CallerMemberName> Optional name As String = Nothing) As Object
        Return GetOnce(Nothing, action, name)
    End Function
    Public Shared Function GetOnce(instance As T, action As Func(Of Object), <CallerMemberName> Optional name As String = Nothing) As Object
        ' A Nothing instance uses the shared store. Under concurrent first calls, GetOrAdd may run
        ' the factory more than once but keeps a single result.
        Dim dic = If(instance Is Nothing, SharedDic, DicInstances.GetOrAdd(instance, Function() New ConcurrentDictionary(Of String, Object)))
        Return dic.GetOrAdd(name, New Func(Of String, Object)(Function(propName As String) action()))
    End Function

    Public Shared Function TryGetOnce(instance As T, action As Func(Of Object), <CallerMemberName> Optional name As String = Nothing) As Object
        ' If the factory throws, nothing is stored and Nothing is returned, so the next call runs
        ' the factory again.
        Return [Try](Function() GetOnce(instance, action, name), Nothing)
    End Function

End Class
