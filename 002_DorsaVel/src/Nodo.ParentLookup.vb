Partial Public MustInherit Class Nodo

    ''' <summary>
    ''' The nearest ancestor node of type T, or Nothing when no parent is one.
    ''' </summary>
    Public Function FindParentNode(Of T As Nodo)() As T
        Return NodosAscendientes.OfType(Of T).FirstOrDefault
    End Function

End Class
