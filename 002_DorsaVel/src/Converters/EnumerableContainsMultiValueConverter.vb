' Reports whether the first bound value, read as a collection, contains every one of the remaining
' values, using the Contains extension over IEnumerable.
Imports System.Windows.Data
Imports ValmeZo

Namespace Converters
    Public Class EnumerableContainsMultiValueConverter
        Implements IMultiValueConverter


        Public Function Convert(value() As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IMultiValueConverter.Convert
            Dim list As IEnumerable = TryCast(value(0), IEnumerable)
            ' When the first value is not a collection the check is skipped and the result is
            ' True. It is also True when only one value is bound, because the loop has nothing to
            ' test.
            If list IsNot Nothing Then

                For i = 1 To value.Count - 1
                    If Not list.Contains(value(i)) Then Return False
                Next
            End If

            Return True
        End Function

        Public Function ConvertBack(value As Object, targetType() As Type, parameter As Object, culture As Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
