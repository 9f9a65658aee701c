' Evaluates a comparison written in the `ConverterParameter` against the bound value and returns
' the result. Numeric values are compared with the number parsed from the parameter, and other
' values with the parameter text.
Imports System.Windows.Data

Namespace Converters

    Public Class ComparisonConverter
        Implements IValueConverter
        Public Const LessThan As String = "menor que "
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            Dim param As String = CStr(parameter)

            ' The `LessThan` prefix form. For example, parameter "menor que 10" with value 7
            ' compares 7 < 10.0, which is True.
            If param.StartsWith(LessThan) Then
                Dim cmp As Object = param.Replace(LessThan, String.Empty)
                If Information.IsNumeric(value) Then cmp = Val(cmp)
                Return value < cmp
            End If

            'else
            If param.Length > 1 Then
                Dim op As Char = param.First
                Dim cmpText As String = param.Remove(0, 1)
                Dim cmp As Object = cmpText
                If Information.IsNumeric(value) Then cmp = Val(cmpText)

                Select Case op
                    Case "="c : Return value = cmp
                    Case ">"c : Return value > cmp
                    Case "<"c : Return value < cmp
                    Case "!"c : Return value <> cmp
                    Case Else
                        ' Any other leading character throws instead of returning a result.
                        Throw New NotImplementedException
                End Select
            End If

            Return False
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function
    End Class

End Namespace
