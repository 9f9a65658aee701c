' Passes every value through unchanged in both directions, so it can be put into any binding to
' give a place where a breakpoint can inspect what flows through without changing the result.
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Markup

Namespace Converters
    Public Class DebugBindingObjectConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            Return value
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return value
        End Function

    End Class

End Namespace
