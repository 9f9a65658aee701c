' Serializes a WPF Color that can also be set and read as text.
Imports ValmeZo
Imports Crono.Sql
Imports System.Windows
Imports System.Windows.Media

<SDL("MEDIA COLOR")>
Partial Public Class MediaColorSerializer : Inherits Serializer(Of Color)

    Public Sub New()

    End Sub

    Public Sub New(item As Color)
        MyBase.New(item)
    End Sub

    Public Sub New(hex As String)
        Me.New(hex.ToByteArray)
    End Sub

    Public Property Name As String

        Set(value As String)
            ' ColorConverter accepts names or hex, so setting "Red" and reading back gives
            ' "#FFFF0000", the #AARRGGBB text of Color.
            Item = ColorConverter.ConvertFromString(value)
        End Set

        Get
            Return Item.ToString
        End Get
    End Property

End Class
