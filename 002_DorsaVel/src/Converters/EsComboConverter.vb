Imports System.Globalization

Namespace Converters
''' <summary>
''' The application resource EsCombo: passes the value through unchanged both ways, and marks the
''' bound form row (WrapRow) to be edited in an editable combo box instead of a text box.
''' </summary>
Public Class EsComboConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return value
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return value
    End Function
End Class
End Namespace
