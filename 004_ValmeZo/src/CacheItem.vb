''' <summary>
''' Item de tipo T que almacena el valor y el instante en que se crea.
''' </summary>
Public Class CacheItem(Of T)

    Public Property Value As T
    Public Property Time As Date

    Sub New(item As T)
        Me.Value = item
        Me.Time = Date.Now
    End Sub

End Class
