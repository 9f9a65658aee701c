Namespace Global.Sydadex.Sql
''' <summary>
''' The value a property takes when its clause is missing; with DontSerializeDefaultValue that value
''' is not written.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public Class DefaultValueAttribute
    Inherits Attribute

    Public ReadOnly Property Value As Object

    Public Sub New(value As Object)
        Me.Value = value
    End Sub

End Class
End Namespace
