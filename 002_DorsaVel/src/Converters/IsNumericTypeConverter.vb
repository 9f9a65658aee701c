Imports System.Windows.Data
Imports ValmeZo

Namespace Converters
    ''' <summary>
    ''' WPF binding converter that exposes the IsNumericType function from ValmeZo to bindings.
    ''' </summary>
    Public Class IsNumericTypeConverter
        Implements IValueConverter


        ''' <summary>
        ''' The targetType, parameter and culture arguments are ignored; the value is returned as
        ''' IsNumericType gives it.
        ''' </summary>
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            ' Only forwards to IsNumericType; the decision is made there.
            Return IsNumericType(value)
        End Function

        ''' <summary>
        ''' Conversion works only one way, so two-way bindings would throw on write-back.
        ''' </summary>
        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
