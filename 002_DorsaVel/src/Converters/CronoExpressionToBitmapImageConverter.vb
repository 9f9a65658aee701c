Imports System.Windows.Data
Imports ValmeZo

Namespace Converters
    Public Class CronoExpressionToBitmapImageConverter
        Implements IValueConverter


        ''' <summary>
        ''' Turns a bound CronoExpression into the image its Icon method returns and gives null for
        ''' any other value, null included. Converting back is not supported and throws.
        ''' </summary>
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            Return If(TypeOf value Is CronoExpression, DirectCast(value, CronoExpression).Icon(), Nothing)
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
