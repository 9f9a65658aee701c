' Passes a bound value through CStr and then through the EnUnaLinea string extension for display.
' Converting back throws.
Imports System.Windows.Data
Imports Crono.Sql
Imports System.Globalization
Imports System.Windows

Namespace Converters
    Public Class EnUnaLineaConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' Values that are not strings are converted with CStr first, so the number 5 reaches
            ' EnUnaLinea as the text 5.
            Return CStr(value).EnUnaLinea
        End Function

        Public Function ConvertBack(value As Object, targetTypes As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
