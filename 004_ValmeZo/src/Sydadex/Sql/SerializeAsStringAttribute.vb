Namespace Global.Sydadex.Sql
''' <summary>
''' The value of the property is written as its text (ToString, or FullName for files and
''' directories) and built again from that text.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public Class SerializeAsStringAttribute
    Inherits Attribute
End Class
End Namespace
