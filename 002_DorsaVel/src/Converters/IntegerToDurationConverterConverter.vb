' Shows a bound number of seconds as the text ToDurationString gives for the matching TimeSpan.
' Converting back throws.
Imports System.Windows.Data
Imports ValmeZo

Namespace Converters
    Public Class IntegerToDurationConverterConverter
        Implements IValueConverter


        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            Try
                If value IsNot Nothing Then
                    ' A value of 90 becomes a span of one minute thirty seconds. A value that
                    ' cannot convert to Integer, such as non-numeric text, lands in the Catch and
                    ' is shown unchanged.
                    Dim duracionEtapa As Integer = value
                    Return New TimeSpan(0, 0, duracionEtapa).ToDurationString
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Return value
            End Try
        End Function

        Public Function ConvertBack(value As Object, targetTypes As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
