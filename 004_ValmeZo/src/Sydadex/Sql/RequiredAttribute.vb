Namespace Global.Sydadex.Sql
''' <summary>
''' The property must have a value.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public Class RequiredAttribute
    Inherits Attribute
End Class
End Namespace
