Imports System.Windows.Data

Namespace View
''' <summary>
''' Maps an SydadexFile to its Icon, and any other value to Nothing. It works one way only, because
''' ConvertBack throws.
''' </summary>
Public Class SydadexFileToIconConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        If TypeOf value Is SydadexFile Then
            Return CType(value, SydadexFile).Icon
        Else
            Return Nothing
        End If
    End Function

    Public Function ConvertBack(value As Object, targetTypes As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class

End Namespace
