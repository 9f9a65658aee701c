' Negates a Boolean in both directions, so a round trip restores the original value. A null value
' converts to False and so gives True, while values CBool cannot convert throw.
Imports System.Windows.Data
Imports System.Globalization

Namespace Converters
    Public Class InverseBooleanConverter
        Implements IValueConverter


        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            Return Not CBool(value)
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return Not CBool(value)
        End Function

    End Class

End Namespace
