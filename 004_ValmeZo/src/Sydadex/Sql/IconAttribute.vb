Namespace Global.Sydadex.Sql
''' <summary>
''' The image shown beside a property or class.
''' </summary>
<AttributeUsage(AttributeTargets.Class Or AttributeTargets.Property)>
Public Class IconAttribute
    Inherits Attribute

    Public ReadOnly Property Icon As Icon

    Public Sub New(icon As Icon)
        Me.Icon = icon
    End Sub

End Class
End Namespace
