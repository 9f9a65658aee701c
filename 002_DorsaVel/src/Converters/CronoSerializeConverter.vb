' Shows any bound object as the text CronoConvert.CronoSerialize produces, and on the way back
' parses a string with CronoDeserialize inside the Try helper.
Imports Crono.Sql
Imports ValmeZo
Imports System.Windows.Data

Namespace Converters
    Public Class CronoSerializeConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            If value IsNot Nothing Then
                Dim serialized As String = CronoConvert.CronoSerialize(value)
                ' Only a parameter that IsEqual matches with SerializationModes.OneLine sends the
                ' text through EnUnaLinea; any other parameter, none included, keeps the
                ' serialized text as produced.
                If ExtensionesDeObject_Sql.IsEqual(SerializationModes.OneLine, parameter) Then serialized = serialized.EnUnaLinea
                Return serialized
            Else
                Return Nothing
            End If
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' Values that are not strings give null without any attempt to deserialize them.
            Return If(TypeOf value Is String, [Try](Of Object)(Function() CStr(value).CronoDeserialize(Of Object), Nothing), Nothing)
        End Function

    End Class

End Namespace
