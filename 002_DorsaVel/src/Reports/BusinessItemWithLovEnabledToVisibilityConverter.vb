' WPF value converter that shows an element only when the bound value is a business item with a
' list of values. It computes a Boolean and hands the Visibility mapping to the standard
' BooleanToVisibilityConverter.
Imports System.Globalization
Imports ValmeZo
Imports System.Windows.Controls
Imports System.Windows.Data

Namespace Reports
Public Class BusinessItemWithLovEnabledToVisibilityConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

        Dim businessItem = TryCast(value, ICommonBusinessItem)
        ' Any null value or any value that is not a business item yields False, so the element
        ' collapses instead of failing.
        Dim lovEnabled = businessItem IsNot Nothing AndAlso businessItem.HasListOfValues()

        Dim booleanToVisibilityConverter = New BooleanToVisibilityConverter()

        Return booleanToVisibilityConverter.Convert(lovEnabled, targetType, parameter, culture)

    End Function

    Public Function ConvertBack(value As Object, targetTypes As Type, parameter As Object, culture As CultureInfo) As Object Implements _
    IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function

End Class
End Namespace
