Namespace Global.Sydadex.Sql
''' <summary>
''' A property (or every property of the class or interface) whose value is Nothing, an empty string or an empty list is not written.
''' </summary>
<AttributeUsage(AttributeTargets.Class Or AttributeTargets.Interface Or AttributeTargets.Property)>
Public Class DontSerializeEmptyAttribute
    Inherits Attribute
End Class
End Namespace
