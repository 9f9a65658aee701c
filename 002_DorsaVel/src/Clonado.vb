''' <summary>
''' Todos los objetos clonables deben implementar <see cref="IClonado"/>
''' </summary>
Partial Public MustInherit Class Clonado
    Implements IClonado

    Protected Sub New()

    End Sub

    ''' <summary>
    ''' Retorna un clon para esta instancia
    ''' </summary>
    Public ReadOnly Property Clon As Clon Implements IClonado.Clon
        Get
            ' Created on first access and reused afterwards, so an instance always returns the
            ' same Clon.
            If _Clon Is Nothing Then _Clon = New Clon(Me)
            Return _Clon
        End Get
    End Property
End Class
