''' <summary>
''' Marks an assembly with one SydadexProducts value, stored read-only when the attribute is built.
''' </summary>
<AttributeUsage(AttributeTargets.Assembly)>
Public Class AssemblySydadexProductAttribute
    Inherits Attribute

    Public ReadOnly Product As SydadexProducts

    Sub New(ByVal product As SydadexProducts)
        Me.Product = product
    End Sub

End Class
