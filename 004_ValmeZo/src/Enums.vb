Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Public Module ExtensionesDeEnum

#Region "DescriptionAttribute"
    <Extension()> Function DescripcionTraducida(valor As [Enum]) As String
        Return Language.Traducir(valor)
    End Function
#End Region

    ''' <summary>
    ''' Only the first attribute of the requested type on the member's field is returned,
    ''' inherited ones are not searched, and Nothing is returned when the member has none.
    ''' </summary>
    <Extension()>
    Public Function GetEnumAttributeOnce(Of EnumAttributeType As {Attribute, New})(val As [Enum]) As EnumAttributeType
        Dim field = val.GetType().GetField(val.ToString)
        Dim attr() = field.GetCustomAttributes(GetType(EnumAttributeType), False)
        If attr.Length > 0 Then
            Return CType(attr(0), EnumAttributeType)
        End If
        Return Nothing
    End Function

End Module

''' <summary>
''' AutomaticNameForColumn tries each member's Pattern against expression syntax, in declaration
''' order; {0} and {1} are argument slots, and Description, when present, formats the resulting
''' name.
''' </summary>
Public Enum OperationsWithCustomName
    <Pattern("CredentialsOf({0})")>
    [CredentialsOf]
    <Pattern("Property({0},{1})")>
    <Description("Property({0}: {1})")>
    [Property]
    <Pattern("Avg({0})")>
    [Avg]
    <Pattern("Min({0})")>
    [Min]
    <Pattern("Max({0})")>
    [Max]
    <Pattern("First({0})")>
    [First]
    <Pattern("Last({0})")>
    [Last]
    <Pattern("ValueOf({0})")>
    [ValueOf]
    <Pattern("NameOf({0})")>
    [NameOf]
    <Pattern("CatalogOf({0})")>
    [CatalogOf]
    <Pattern("DictionaryOf({0})")>
    [DictionaryOf]
End Enum
