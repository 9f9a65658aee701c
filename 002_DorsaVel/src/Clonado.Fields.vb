Partial Public MustInherit Class Clonado
    ''' <summary>The clone of this instance, made on first use.</summary>
    Private _Clon As Clon
End Class
