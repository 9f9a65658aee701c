''' <summary>
''' Holds a product name and the WixFile it refers to, both set by the two-argument constructor.
''' </summary>
Public Class WixShortcut

    Public Property Executable As WixFile
    Public Property ProductName As String

    Sub New(ByVal name As String, ByVal file As WixFile)
        Me.ProductName = name
        Me.Executable = file
    End Sub

    Sub New()
        Throw New NotImplementedException
    End Sub

End Class
