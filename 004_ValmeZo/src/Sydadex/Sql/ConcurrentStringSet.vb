Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' A thread-safe set of texts that ignores case.
    ''' </summary>
    Public Class ConcurrentStringSet
        Inherits ConcurrentHashSet(Of String)

        Public Sub New()
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub

    End Class

End Namespace
