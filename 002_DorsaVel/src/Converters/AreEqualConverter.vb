' Value converters that compare a bound value with the binding's `ConverterParameter`.
' `AreEqualConverter` holds the comparison rules and exposes a shared `Singleton`. The other
' converters reuse it and either negate the result or turn it into a `Visibility`. The two-way
' forms support radio-style bindings: checking a control writes the parameter back, and any other
' state leaves the source untouched.
Imports System.Windows.Controls
Imports System.Windows.Data

Imports ValmeZo
Imports Crono.Sql

Namespace Converters

    Public Class AreEqualConverter
        Implements IValueConverter

        Public Shared ReadOnly Singleton As New AreEqualConverter
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            ' These cases use reference identity. Examples: value and parameter both `Nothing`
            ' gives True, a `DBNull` value against `DBNull.Value` gives True, and `Nothing`
            ' against any object gives False.
            If parameter Is Nothing OrElse value Is Nothing OrElse parameter Is DBNull.Value OrElse parameter Is SelectAll.Value Then
                Return value Is parameter
            End If

            If TypeOf (value) Is Boolean Then
                ' Boolean values compare against the parameter parsed as a Boolean. For example,
                ' True with parameter "True" gives True.
                Return value = Boolean.Parse(parameter)
            End If

            If IsNumeric(value) Then
                ' Numeric values compare against `Val(parameter)`. For example, value 5 with
                ' parameter "5" becomes 5 = 5.0, which is True. A parameter such as "5x" also
                ' gives 5.
                Return value = Val(parameter)
            End If

            Return value.Equals(parameter)
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' Only a True input, such as a checked box, writes the parameter to the source. False
            ' is ignored, so unchecking one option does not clear the value set by another.
            If Not value.Equals(True) Then Return Binding.DoNothing
            Return parameter
        End Function
    End Class

    Public Class AreNotEqualConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            Return Not AreEqualConverter.Singleton.Convert(value, targetType, parameter, culture)
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' Mirror of the equal case: an unchecked state writes the parameter, and a checked
            ' state leaves the source unchanged.
            If Not value.Equals(True) Then Return parameter
            Return Binding.DoNothing
        End Function
    End Class

    Public Class AreEqualToVisibilityConverter : Implements IValueConverter
        Private Shared ReadOnly Property BooleanToVisibilityConverter As BooleanToVisibilityConverter
            Get
                Return ConverterHandlerExtension.GetValueConverter(Of BooleanToVisibilityConverter)()
            End Get
        End Property
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            ' Equality result goes through the standard `BooleanToVisibilityConverter`, so a
            ' mismatch collapses the element.
            Return BooleanToVisibilityConverter.Convert(AreEqualConverter.Singleton.Convert(value, Nothing, parameter, Nothing), Nothing, Nothing, Nothing)
        End Function


        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function
    End Class

    Public Class AreNotEqualToVisibilityConverter : Implements IValueConverter
        Private Shared ReadOnly Property BooleanToVisibilityConverter As BooleanToVisibilityConverter
            Get
                Return ConverterHandlerExtension.GetValueConverter(Of BooleanToVisibilityConverter)()
            End Get
        End Property

        Private Shared ReadOnly Property AreNotEqualConverter As AreNotEqualConverter
            Get
                Return ConverterHandlerExtension.GetValueConverter(Of AreNotEqualConverter)()
            End Get
        End Property
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            ' The not-equal result is mapped the same way, so an element is visible only when the
            ' value differs from the parameter.
            Return BooleanToVisibilityConverter.Convert(AreNotEqualConverter.Convert(value, Nothing, parameter, Nothing), Nothing, Nothing, Nothing)
        End Function


        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function
    End Class

End Namespace
