' Turns an Images16 enum value into its bitmap through ToBitmapImage. Any other value, null
' included, gives null, because the TypeOf test fails before the cast is reached. Converting back
' throws.
Imports System.Windows.Data
Imports ValmeZo

Namespace Converters
    Public Class Images16ToBitmapImageConverter
        Implements IValueConverter


        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            Return CObj(If(TypeOf value Is Images16, CType(CInt(value), Images16).ToBitmapImage, Nothing))
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
