' Returns the negation of whether the bound collection holds the converter parameter, so True
' means the parameter is absent. The test goes through the Contains extension, and converting back
' throws.
Imports System.Windows.Data
Imports ValmeZo

Namespace Converters
    Public Class EnumerableNOTContainsValueConverter
        Implements IValueConverter


        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            Return Not TryCast(value, IEnumerable).Contains(parameter)
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
