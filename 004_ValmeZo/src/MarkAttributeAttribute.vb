''' <summary>
''' Classes and methods. Mark accepts any value allowed as an attribute argument.
''' </summary>
<AttributeUsage(AttributeTargets.Class Or AttributeTargets.Method)>
Public Class MarkAttributeAttribute
    Inherits Attribute

    Public ReadOnly Mark As Object

    Sub New(mark As Object)
        Me.Mark = mark
    End Sub

End Class
