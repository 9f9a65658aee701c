Namespace Global.Sydadex.Sql
''' <summary>
''' The property has no column in the database table of the entity.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public Class DbIgnoreAttribute
    Inherits Attribute
End Class
End Namespace
