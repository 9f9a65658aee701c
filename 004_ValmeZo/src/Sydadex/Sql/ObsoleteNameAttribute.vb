Namespace Global.Sydadex.Sql
''' <summary>
''' A former keyword of a class or former name of a property: accepted when reading, never written.
''' </summary>
<AttributeUsage(AttributeTargets.Class Or AttributeTargets.Interface Or AttributeTargets.Property, AllowMultiple:=True, Inherited:=False)>
Public Class ObsoleteNameAttribute
    Inherits Attribute

    Public ReadOnly Property Name As String

    Public Sub New(name As String)
        Me.Name = name
    End Sub

End Class
End Namespace
