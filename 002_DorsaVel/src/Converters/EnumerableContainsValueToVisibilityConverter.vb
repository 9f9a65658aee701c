' Shows an element only when the bound collection holds the converter parameter. A match gives
' Visibility.Visible and anything else gives Collapsed, which removes the element from layout
' instead of merely hiding it.
Imports System.Windows.Data
Imports System.Windows
Imports ValmeZo

Namespace Converters
    Public Class EnumerableContainsValueToVisibilityConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            Return If(TryCast(value, IEnumerable).Contains(parameter), Visibility.Visible, Visibility.Collapsed)
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
