Imports System.Windows.Data

Namespace Converters
    ''' <summary>
    ''' WPF binding converter whose result is the Boolean opposite of NullToBooleanConverter,
    ''' reusing the instance returned by ConverterHandlerExtension.GetValueConverter.
    ''' </summary>
    Public Class InverseNullToBooleanConverter
        Implements IValueConverter


        ''' <summary>
        ''' CBool turns the inner result into a Boolean before negating, so the inner converter must
        ''' return a value convertible to Boolean; Nothing becomes False and therefore yields True.
        ''' </summary>
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            ' Negates the result of the shared NullToBooleanConverter, passing all arguments
            ' through unchanged.
            Return Not CBool(DorsaVel.Converters.ConverterHandlerExtension.GetValueConverter(Of NullToBooleanConverter)().Convert(value, targetType, parameter, culture))
        End Function

        ''' <summary>
        ''' Conversion works only one way, so bindings using this converter must not push values
        ''' back.
        ''' </summary>
        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
