Namespace Global.Sydadex.Sql
''' <summary>
''' The property points at the object that holds this one: it is not written, and the reader sets it
''' to the owner after building the child.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public Class ParentAttribute
    Inherits Attribute
End Class
End Namespace
