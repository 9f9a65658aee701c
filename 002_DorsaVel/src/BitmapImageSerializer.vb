' Exposes a wrapped BitmapImage as bytes: reading encodes the current image, and writing decodes
' bytes into it.
Imports ValmeZo
Imports Crono.Sql
Imports System.IO
Imports System.Windows
Imports System.Windows.Media.Imaging

<SDL("BITMAP")>
Public Class BitmapImageSerializer : Inherits Serializer(Of BitmapImage)

    Private _bytes As Byte()

    Public Sub New()
        MyBase.new(New BitmapImage())
    End Sub

    Public Sub New(bmp As BitmapImage)
        Me.Item = bmp
    End Sub

    Public Property Bytes As Byte()
        Get
            Return Item.ToByteArray(FileExtensions.Empty)
        End Get
        Set(value As Byte())
            ' The item must not be initialized yet, because a BitmapImage allows only one
            ' BeginInit/EndInit pass. Freeze then makes it read-only.
            Item.BeginInit()
            Item.StreamSource = New MemoryStream(value)
            Item.EndInit()
            Item.Freeze()
        End Set
    End Property

End Class
