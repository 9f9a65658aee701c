' Packs the values of a multi-binding into one array. When the binding supplies a target type,
' that type is built from the array through TryCreateFrom instead.
Imports Crono.Sql
Imports System.Windows.Data

Namespace Converters
    Public Class MultiValuesToArray
        Implements IMultiValueConverter

        Public Function Convert(value() As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IMultiValueConverter.Convert
            ' A null array, or one where every value is null, gives null, so a binding whose
            ' sources are all unset yields no object.
            If value IsNot Nothing AndAlso Not value.All(Function(o As Object) o Is Nothing) Then
                If targetType Is Nothing Then
                    Convert = value.ToArray
                Else
                    Convert = targetType.TryCreateFrom(value.ToArray)
                End If
            Else
                Convert = Nothing
            End If
        End Function

        Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
