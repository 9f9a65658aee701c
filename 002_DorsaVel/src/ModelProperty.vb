''' <summary>
''' Atributo que implementa una posición para los campos; que permitirá ordenarlos
''' </summary>
Public Class ModelProperty
    Inherits Attribute
    ''' <summary>
    ''' Default
    ''' </summary>
    Public Sub New()
        ' Fields without an explicit position get Integer.MaxValue, so they sort after every field
        ' that has one.
        Posicion = Integer.MaxValue
    End Sub
    ''' <summary>
    ''' Posición del campo
    ''' </summary>
    Public Property Posicion As Integer
    ''' <summary>
    ''' Init con posición
    ''' </summary>
    ''' <param name="posicionCampo">Posición del campo</param>
    Public Sub New(ByVal posicionCampo As Integer)
        Me.Posicion = posicionCampo
    End Sub
End Class
