Namespace Global.Sydadex.Sql
''' <summary>
''' The property is never written nor read by the SDL serializer.
''' </summary>
<AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field)>
Public Class NoSerialize
    Inherits Attribute
End Class
End Namespace
