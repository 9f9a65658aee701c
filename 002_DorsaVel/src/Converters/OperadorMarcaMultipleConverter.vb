Imports System.Globalization
Imports ValmeZo

Namespace Converters
''' <summary>
''' True when the operator picks several values at once (a list operator), so the value list of a filter
''' shows check boxes.
''' </summary>
Public Class OperadorMarcaMultipleConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If Not TypeOf value Is OperatorType Then Return False
        Return CType(value, OperatorType).EsLista
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function
End Class
End Namespace
