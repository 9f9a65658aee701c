Namespace Global.Sydadex.Sql
''' <summary>
''' Position of a property among the properties of its class: ordered ones come first, by Order.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public Class SerializationOrderAttribute
    Inherits Attribute

    Public ReadOnly Property Order As Integer

    Public Sub New(order As Integer)
        Me.Order = order
    End Sub

End Class
End Namespace
