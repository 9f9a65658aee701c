''' <summary>
''' IClonado
''' </summary>
Public Interface IClonado
    ''' <summary>
    ''' Retorna un clon de la instancia
    ''' </summary>
    ReadOnly Property Clon As Clon
End Interface
