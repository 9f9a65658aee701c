' Serializes an OperatorType as its member name and reads it back from text. Text that is not a
' current name falls back to the nested enum of older names. Each of those members carries an
' OperatorTraslationAttribute holding the matching OperatorType.
Imports Sydadex.Sql

Public Class OperatorTypeSerializer
    Inherits CustomSerializer(Of OperatorType)
    Implements IDeserializer

    Sub New(item As OperatorType)
        MyBase.New(item)
    End Sub

    Sub New(value As String)
        MyBase.New(value.ToEnum(Of OperatorType))

        'En caso de que el op esté serializado de la versión de Cronte Common anterior.
        If Item = OperatorType.Default And value.ToString <> Item.ToString Then
            ' Reached when parsing gave Default but the text is not Default's own name. For
            ' example, "Igual" parses to the old member tagged with OperatorType value 1.
            Dim attr As OperatorTraslationAttribute = value.ToEnum(Of TiposOperadorObosleto).GetEnumAttribute(Of OperatorTraslationAttribute)()
            ' With no old member or attribute found, the operator stays Default.
            If Not attr Is Nothing Then Item = CType(attr.Item, OperatorType)
        End If
    End Sub

    Public Overrides Function Serialize() As String
        ' Writes the current member name, so reading it back never needs the older-name path.
        Return Item.ToString().SydadexSerialize()
    End Function

    Public Function Deserialize() As Object Implements IDeserializer.Deserialize
        Return Item
    End Function

    Public Enum TiposOperadorObosleto As Integer
        <OperatorTraslation(0)> Ninguno
        <OperatorTraslation(1)> Igual
        <OperatorTraslation(2)> Distinto
        <OperatorTraslation(5)> En
        <OperatorTraslation(6)> NoEn
        <OperatorTraslation(7)> MenorQue
        <OperatorTraslation(8)> MayorQue
        <OperatorTraslation(9)> MenorOIgualQue
        <OperatorTraslation(10)> MayorOIgualQue
        <OperatorTraslation(11)> Contiene
        <OperatorTraslation(12)> NoContiene
        <OperatorTraslation(13)> ComienzaPor
        <OperatorTraslation(14)> NoComienzaPor
        <OperatorTraslation(15)> TerminaEn
        <OperatorTraslation(16)> NoTerminaEn
        <OperatorTraslation(17)> Entre
        <OperatorTraslation(18)> Nulo
        <OperatorTraslation(19)> NoNulo
        <OperatorTraslation(20)> Como
        <OperatorTraslation(21)> NoComo
        <OperatorTraslation(22)> EnSubConsulta
        <OperatorTraslation(23)> NoEnSubConsulta
        <OperatorTraslation(26)> Que
        <OperatorTraslation(27)> QueNo
    End Enum

End Class

''' <summary>
''' Carries one OperatorType per older name; the constructor's OperatorType value is stored in Item
''' as an Enum.
''' </summary>
Friend Class OperatorTraslationAttribute
    Inherits Attribute
    Property Item As [Enum]

    Sub New(obj As OperatorType)
        Item = obj
    End Sub

End Class
