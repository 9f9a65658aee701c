' Fold the values of a multi-binding into one Boolean or Visibility. Values that are not Boolean,
' such as null or an unset value, are ignored by each rule: they neither make AllTrue fail nor
' make AnyTrue succeed. AnyTrueToVisibilityConverter reuses a shared AnyTrueConverter so both
' apply the same rule. None of the converters convert back.
Imports ValmeZo
Imports System.Windows
Imports System.Windows.Data
Namespace Converters

    Public Class AllTrueConverter
        Implements IMultiValueConverter

        Public Function Convert(value() As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IMultiValueConverter.Convert
            ' With no values, or only non-Boolean ones, the result is True; for True, Nothing,
            ' False it is False.
            Return value.All(Function(v As Object) Not TypeOf v Is Boolean OrElse DirectCast(v, Boolean))
        End Function

        Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function

    End Class

    Public Class AnyTrueConverter
        Implements IMultiValueConverter

        Public Function Convert(value() As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IMultiValueConverter.Convert
            ' With no values the result is False. For Nothing, "x", True it is True, because the
            ' last entry is the only Boolean and it is True.
            Return value.Any(Function(v As Object) TypeOf v Is Boolean AndAlso DirectCast(v, Boolean))
        End Function

        Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function

    End Class

    Public Class AllTrueToVisibilityConverter
        Implements IMultiValueConverter

        Public Function Convert(value() As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IMultiValueConverter.Convert
            ' Collapsed only when some value is a Boolean False, so an empty array or all-null
            ' values stay Visible, in line with AllTrueConverter.
            Return If(value.Any(Function(v As Object) TypeOf v Is Boolean AndAlso Not DirectCast(v, Boolean)), Visibility.Collapsed, Visibility.Visible)


        End Function

        Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function

    End Class

    Public Class AnyTrueToVisibilityConverter
        Implements IMultiValueConverter

        Private Shared ReadOnly AnyTrueConverter As New AnyTrueConverter

        Public Function Convert(value() As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IMultiValueConverter.Convert
            Return If(CBool(AnyTrueConverter.Convert(value, targetType, parameter, culture)), Visibility.Visible, Visibility.Collapsed)
        End Function

        Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
