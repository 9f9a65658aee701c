''' <summary>
''' Wraps a byte array as the Data of an IImageBytes.
''' </summary>
Public Class ImageBytes
    Implements IImageBytes

    Public Property Data As Byte() Implements IImageBytes.Data

    Public Sub New()
    End Sub
    Public Sub New(bytes As Byte())
        Data = bytes
    End Sub
End Class
