' Turns a display-format string into a format pattern through the DisplayFormatToFormatPattern
' string extension. It does this both as a binding converter and through a static helper for code
' that has no binding.
Imports ValmeZo
Imports System.Windows.Data

Namespace Converters
    Public Class DisplayFormatToFormatPatternConverter
        Implements IValueConverter

        ''' <summary>
        ''' The single instance that the static Convert reuses, so callers from code never create
        ''' their own.
        ''' </summary>
        Private Shared ReadOnly Singleton As New DisplayFormatToFormatPatternConverter

        ''' <summary>
        ''' A null argument gives null, because the instance Convert only transforms values that are
        ''' strings.
        ''' </summary>
        Public Shared Function Convert(displayFormat As String) As String
            Return Singleton.Convert(displayFormat, Nothing, Nothing, Nothing)
        End Function

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            Return If(TypeOf value Is String, CStr(value).DisplayFormatToFormatPattern, Nothing)
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
