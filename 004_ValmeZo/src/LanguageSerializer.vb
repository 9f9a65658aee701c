Imports System.Globalization
Imports Sydadex.Sql

''' <summary>
''' Esta clase se encarga de serializar los Languages en SydadexSql.
''' DESACONSEJABLE: en todo caso se debe utilizar el SydadexExpression como seializer ya que permite trabajar con un CultureInfo o un Languages
''' de forma nativa. Esta clase se crea para erradicar el uso de cultureinfo en el motor cuando tuvimos la migración a NETCORE y nos dimos
''' cuenta de que un catálogo no podía guardar idiomas no existentes en el sistema operativo.
''' </summary>
<System.Obsolete("08/04/2020 - Esta clase sirve para migrar los catálogos cuyos idiomas estaban guardados con cultureinfo, borrar puna vez migrados todos los catálogos.")>
Public Class LanguageSerializer
    Inherits CustomSerializer(Of Languages)
    Implements IDeserializer

    Public Sub New(lang As Languages)
        MyBase.New(lang)
    End Sub

    Public Sub New(value As CultureInfo)
        ' Only the language of the culture is kept. This way a catalogue can hold languages
        ' that the operating system lacks.
        MyBase.New(value.Language)
    End Sub

    Public Sub New(value As String)
        ' The text is parsed by enum member name or by the code a member carries ("es").
        MyBase.New(value.ToEnum(Of Languages))
    End Sub

    Public Overrides Function Serialize() As String
        ' A language with a code attribute is written as that code. Any other language is
        ' written as its enum member name.
        If Item.CodeAttribute.IsNullOrEmpty Then
            Return Item.ToString.SydadexSerialize
        Else
            Return Item.CodeAttribute.SydadexSerialize
        End If
    End Function

    Public Function Deserialize() As Object Implements IDeserializer.Deserialize
        Return Item
    End Function

End Class
