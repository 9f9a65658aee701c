' Maps a Boolean to `Visible` or `Hidden`, so the element keeps its layout space when hidden.
' Converting back gives True only for `Visible`.
Imports System.Windows
Imports System.Windows.Data

Namespace Converters
    Public Class BooleanVisibilityHiddenConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            ' `CBool(Nothing)` is False, so an unset binding hides the element.
            If CBool(value) Then
                Return Visibility.Visible
            End If
            Return Visibility.Hidden
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return value = Visibility.Visible
        End Function
    End Class
End Namespace
