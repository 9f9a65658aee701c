Namespace Global.Sydadex.Sql
''' <summary>
''' Marks a class, interface or property with a SerializationPriorities value; lower values are
''' written before higher ones.
''' </summary>
<AttributeUsage(AttributeTargets.Class Or AttributeTargets.Interface Or AttributeTargets.Property)>
Public Class SerializationPriorityAttribute
    Inherits Attribute

    Public ReadOnly Property Priority As SerializationPriorities

    Public Sub New(priority As SerializationPriorities)
        Me.Priority = priority
    End Sub

End Class
End Namespace
