''' <summary>
''' Non-generic form over Object values; the generic node copies an enum item's display text, value
''' and icon.
''' </summary>
Public Class NodeEnumItem
    Inherits NodeEnumItem(Of Object)

    Sub New(item As EnumItem(Of Object))
        MyBase.New(item)
    End Sub
End Class
Public Class NodeEnumItem(Of T)
    Inherits Nodo

    Public ReadOnly Property Value As T

    Sub New(item As EnumItem(Of T))
        Texto = item.Display
        Me.Value = item.Value
        Icono = item.Image16
    End Sub
End Class
