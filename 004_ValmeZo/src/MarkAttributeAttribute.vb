''' <summary>
''' Methods only. Mark accepts any value allowed as an attribute argument.
''' </summary>
<AttributeUsage(AttributeTargets.Method)>
Public Class MarkAttributeAttribute
    Inherits Attribute

    Public ReadOnly Mark As Object

    Sub New(mark As Object)
        Me.Mark = mark
    End Sub

End Class
