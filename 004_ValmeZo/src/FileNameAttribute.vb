''' <summary>
''' Attaches a file name string, kept in Name, to the marked target.
''' </summary>
Public Class FileNameAttribute
    Inherits Attribute

    Public Property Name As String

    Sub New(name As String)
        Me.Name = name
    End Sub

End Class
