Namespace Global.Sydadex.Sql
''' <summary>
''' The value of the property keeps its own lines even where the owner would be written on one line.
''' </summary>
<AttributeUsage(AttributeTargets.Class Or AttributeTargets.Interface Or AttributeTargets.Property)>
Public Class DontSerializeInOneLineAttribute
    Inherits Attribute
End Class
End Namespace
