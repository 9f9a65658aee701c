''' <summary>
''' Marks the property whose value describes an entity (Entity.EntityDescription).
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public Class DescriptionEntityAttribute
    Inherits Attribute
End Class
