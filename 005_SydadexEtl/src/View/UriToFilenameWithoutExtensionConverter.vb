' Turns a Uri into a display name; for example, ".../Load_Orders.v2.xaml" becomes "Load Orders".
Imports System.Windows.Data

Namespace View
Public Class UriToFilenameWithoutExtensionConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        If value IsNot Nothing AndAlso TypeOf value Is Uri Then
            ' Keeps the text after the last slash and before the first dot, then swaps underscores
            ' for spaces.
            Return value.ToString().Split("/").Last().Split(".").First().Replace("_", " ")
        End If
        Return String.Empty
    End Function

    Public Function ConvertBack(value As Object, targetTypes As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
End Namespace
