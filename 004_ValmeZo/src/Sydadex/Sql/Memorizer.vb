Imports System.Collections.Concurrent

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Remembers a value computed once (or once per key) until Forget is called.
    ''' </summary>
    Public Class Memorizer(Of T)

        Private ReadOnly Values As New ConcurrentDictionary(Of String, T)(StringComparer.Ordinal)
        Private Const NoKey As String = ""

        ''' <summary>
        ''' The remembered value, computed by the function the first time.
        ''' </summary>
        Public Function GetOrAdd(valueFactory As Func(Of T)) As T
            Return GetOrAdd(NoKey, valueFactory)
        End Function

        ''' <summary>
        ''' The value remembered for the key, computed by the function the first time.
        ''' </summary>
        Public Function GetOrAdd(key As String, valueFactory As Func(Of T)) As T
            Return Values.GetOrAdd(If(key, NoKey), Function(k) valueFactory())
        End Function

        ''' <summary>
        ''' Drops every remembered value, so the next GetOrAdd computes again.
        ''' </summary>
        Public Sub Forget()
            Values.Clear()
        End Sub

    End Class

End Namespace
