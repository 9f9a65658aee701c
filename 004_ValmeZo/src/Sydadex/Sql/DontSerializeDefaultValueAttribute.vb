Namespace Global.Sydadex.Sql
''' <summary>
''' A property (or every property of the class or interface) whose value equals its default (DefaultValue, or the default of its type) is not written.
''' </summary>
<AttributeUsage(AttributeTargets.Class Or AttributeTargets.Interface Or AttributeTargets.Property)>
Public Class DontSerializeDefaultValueAttribute
    Inherits Attribute
End Class
End Namespace
