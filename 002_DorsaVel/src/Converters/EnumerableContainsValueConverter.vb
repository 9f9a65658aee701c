' Answers whether the bound collection holds the converter parameter, using the Contains extension
' over a non-generic IEnumerable. Converting back is not supported and throws.
Imports System.Windows.Data
Imports ValmeZo

Namespace Converters
    Public Class EnumerableContainsValueConverter
        Implements IValueConverter


        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            Return TryCast(value, IEnumerable).Contains(parameter)
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
