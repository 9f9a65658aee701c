''' <summary>
''' Attribute holding a text template, set once by the constructor and read-only afterward.
''' </summary>
<AttributeUsage(AttributeTargets.All)>
Public Class Pattern
    Inherits Attribute
    Public Sub New(text As String)
        Me.Pattern = text
    End Sub
    Public ReadOnly Property Pattern As String

End Class
