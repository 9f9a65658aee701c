Imports System.Globalization
Imports System.Windows.Data
Imports ValmeZo

Namespace View
''' <summary>
''' One-way WPF binding converter that shows a table column as the text from its
''' GetNameWithDataType.
''' </summary>
Public Class TableColumnToNameWithDataType
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Only ICommonTableColumn values are formatted. Anything else, including Nothing, shows as
        ' blank.
        If TypeOf value Is ICommonTableColumn Then Return DirectCast(value, ICommonTableColumn).GetNameWithDataType
        Return Nothing
    End Function

    Public Function ConvertBack(value As Object, targetTypes As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Conversion back is not supported, so this converter only suits bindings that never push
        ' a value from the target back to the source.
        Throw New NotImplementedException()
    End Function

End Class
End Namespace
