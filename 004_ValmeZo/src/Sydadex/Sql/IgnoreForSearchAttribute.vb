Namespace Global.Sydadex.Sql
''' <summary>
''' The property takes no part in searches over the entity.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public Class IgnoreForSearchAttribute
    Inherits Attribute
End Class
End Namespace
