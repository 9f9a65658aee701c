' Wraps a BasicFormat for SDL under the "BASIC FORMAT" tag and exposes its FormatType; a Default
' type serializes to Nothing.
Imports Sydadex.Sql


<SDL("BASIC FORMAT")>
Public Class BasicFormatSerializer
    Inherits Serializer(Of BasicFormat)

    Public Sub New()
        MyBase.New()
        Item = New BasicFormat
    End Sub

    Public Sub New(bf As BasicFormat)
        MyBase.New(bf)
    End Sub

    Public Property FormatType As BasicFormatTypes
        Get
            Return Item.FormatType
        End Get
        Set(value As BasicFormatTypes)
            Item.FormatType = value
        End Set
    End Property

    Public Overrides Function Serialize() As String
        ' A Default format writes no text; any other type uses the base serialization.
        If FormatType = BasicFormatTypes.Default Then
            Return Nothing
        End If
        Return MyBase.Serialize
    End Function

End Class
