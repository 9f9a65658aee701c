' Wraps an IFormat for catalog migration. It is built directly or from text parsed by ToFormat,
' and Deserialize returns the wrapped format.
Imports Sydadex.Sql

<Obsolete("10/06/2020 - Esta clase sirve para migrar los catálogos, donde el formato de los BI estaban en las propiedades Format(String), IsHyperlink, IsImage")>
Public Class FormatSerializer
    Inherits CustomSerializer(Of IFormat)
    Implements IDeserializer

    Sub New(format As IFormat)
        MyBase.New(format)
    End Sub

    Sub New(value As String)
        Me.New(value.ToFormat)
    End Sub

    Public Function Deserialize() As Object Implements IDeserializer.Deserialize
        Return Item
    End Function

End Class
