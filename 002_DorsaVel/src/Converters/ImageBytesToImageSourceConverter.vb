' Converts between IImageBytes and image sources: forward through ToImageSource, and back through
' ExtensionesDeImageSource.ToImageBytes.
Imports System.Windows.Data
Imports ValmeZo

Namespace Converters
    Public Class ImageBytesToImageSourceConverter
        Implements IValueConverter


        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            Return CObj(If(TypeOf value Is IImageBytes, DirectCast(value, IImageBytes).ToImageSource, Nothing))
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' Only a BitmapImage is accepted on the way back; any other image source type, or
            ' null, gives null.
            Return CObj(If(TypeOf value Is System.Windows.Media.Imaging.BitmapImage, ExtensionesDeImageSource.ToImageBytes(DirectCast(value, System.Windows.Media.Imaging.BitmapImage)), Nothing))
        End Function

    End Class

End Namespace
