''' <summary>
''' Colección de ítems de tipo T. Se pueden recuperar por un identificador único o buscar. La validez no se comprueba
''' hasta que se consulta el ítem. El ítem no se borra hasta que se encuentra caducado.
''' </summary>
Public Class Cache(Of T)
    Private Dic As New Dictionary(Of String, CacheItem(Of T))

    Public Sub Add(key As String, item As T)
        If Dic.ContainsKey(key) Then
            Dic.Remove(key)
        End If
        Dic.Add(key, New CacheItem(Of T)(item))
    End Sub

    Public Function Item(key As String) As T
        If Dic.ContainsKey(key) Then
            Return Dic(key).Value
        Else
            Return Nothing
        End If
    End Function

    Public Function Item(key As String, validity As TimeSpan) As T
        If ContainsKey(key, validity) Then
            Return Item(key)
        Else
            Return Nothing
        End If
    End Function

    Public Function Item(key As String, validity As TimeSpan, createfunction As Func(Of String, T)) As T
        If ContainsKey(key, validity) Then
            Return Item(key)
        Else
            Dim val As T = createfunction(key)
            Add(key, val)
            Return val
        End If
    End Function

    Public Function ContainsKey(key As String) As Boolean
        Return Dic.ContainsKey(key)
    End Function

    Public Function ContainsKey(key As String, validity As TimeSpan) As Boolean
        If Dic.ContainsKey(key) Then
            Return Date.Now.Subtract(Dic(key).Time) < validity
        Else
            Return False
        End If
    End Function
End Class
