' Shows an element only while the bound collection lacks the converter parameter. Absence gives
' Visibility.Visible and presence gives Collapsed, which also removes the element from layout.
' Converting back throws.
Imports System.Windows.Data
Imports ValmeZo

Namespace Converters
    Public Class EnumerableNOTContainsValueToVisibilityConverter
        Implements IValueConverter


        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            Return If(Not TryCast(value, System.Collections.IEnumerable).Contains(parameter), System.Windows.Visibility.Visible, System.Windows.Visibility.Collapsed)
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
