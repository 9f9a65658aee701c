Imports System.Collections.Concurrent

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' A thread-safe set: each item at most once. Keys lists a snapshot of the items.
    ''' </summary>
    Public Class ConcurrentHashSet(Of T)
        Implements IEnumerable(Of T)

        Private ReadOnly Items As ConcurrentDictionary(Of T, Byte)

        Public Sub New()
            Items = New ConcurrentDictionary(Of T, Byte)
        End Sub

        Public Sub New(comparer As IEqualityComparer(Of T))
            Items = New ConcurrentDictionary(Of T, Byte)(comparer)
        End Sub

        ''' <summary>
        ''' True when the item was not in the set yet.
        ''' </summary>
        Public Function TryAdd(item As T) As Boolean
            Return Items.TryAdd(item, 0)
        End Function

        Public Sub AddRange(values As IEnumerable(Of T))
            If values Is Nothing Then Return
            For Each item In values
                Items.TryAdd(item, 0)
            Next
        End Sub

        ''' <summary>
        ''' True when the item was in the set.
        ''' </summary>
        Public Function TryRemove(item As T) As Boolean
            Dim b As Byte
            Return Items.TryRemove(item, b)
        End Function

        Public Function Contains(item As T) As Boolean
            Return Items.ContainsKey(item)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Public ReadOnly Property Keys As ICollection(Of T)
            Get
                Return Items.Keys
            End Get
        End Property

        Public Sub Clear()
            Items.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return Items.Keys.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

    End Class

End Namespace
