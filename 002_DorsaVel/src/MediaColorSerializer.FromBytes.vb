Imports System.Windows.Media

Partial Public Class MediaColorSerializer

    ''' <summary>
    ''' The colour of the bytes of its hexadecimal text: four bytes are alpha, red, green and blue
    ''' ("#FF3C3C3C", as Name writes it), three bytes red, green and blue of an opaque colour.
    ''' </summary>
    Public Sub New(bytes As Byte())
        MyBase.New(If(bytes.Length = 3, Color.FromRgb(bytes(0), bytes(1), bytes(2)), Color.FromArgb(bytes(0), bytes(1), bytes(2), bytes(3))))
    End Sub

End Class
