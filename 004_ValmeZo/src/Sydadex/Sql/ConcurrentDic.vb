Imports System.Collections.Concurrent

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' A thread-safe dictionary that can also compute a missing value from a function without
    ''' arguments.
    ''' </summary>
    Public Class ConcurrentDic(Of TKey, TValue)
        Inherits ConcurrentDictionary(Of TKey, TValue)

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(comparer As IEqualityComparer(Of TKey))
            MyBase.New(comparer)
        End Sub

        Public Overloads Function GetOrAdd(key As TKey, valueFactory As Func(Of TValue)) As TValue
            Return MyBase.GetOrAdd(key, Function(k) valueFactory())
        End Function

    End Class

End Namespace
