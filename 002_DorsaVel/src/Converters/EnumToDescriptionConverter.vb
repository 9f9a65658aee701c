Imports System.Windows.Data
Imports Crono.Sql

Namespace Converters
    Public Class EnumToDescriptionConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            ' A value that is not an enum makes the cast throw, and the catch turns that into no
            ' text.
            Try
                Return DirectCast(value, [Enum]).DescriptionAttribute
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            If parameter Is Nothing Then parameter = " "
            ' Unless the separator is a space, spaces are removed before splitting. For example,
            ' "Red, Green" with parameter "," gives the list {"Red", "Green"}. A null value gives
            ' an empty string, not a list.
            Dim texto = If(parameter.ToString = " ", value?.ToString, value?.ToString.Replace(" ", [String].Empty))
            Return If(value Is Nothing, [String].Empty, DirectCast(texto.Split(parameter.ToString), IEnumerable(Of String)).ToList)
        End Function

    End Class

End Namespace
