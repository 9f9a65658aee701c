Imports System.Windows.Data

Imports ValmeZo

Namespace Converters

    ''' <summary>
    ''' Adds the binding's converter parameter to numeric source values, for one-way bindings only.
    ''' </summary>
    Public Class AddSomethingConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            ' Numeric values get the parameter added through late binding. Any other value passes
            ' through unchanged.
            If IsNumeric(value) Then
                ' With late binding, a numeric string parameter is converted to a number, so 3
                ' with "5" gives 8; a numeric string value with a string parameter concatenates,
                ' so "3" with "5" gives "35".
                Return value + parameter
            End If
            Return value
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' Any binding that writes back to its source fails here.
            Throw New NotImplementedException()
        End Function
    End Class


End Namespace
