' Chains two shared converters obtained from ConverterHandlerExtension. A Boolean is first negated
' by InverseBooleanConverter and then mapped by the WPF BooleanToVisibilityConverter, so True
' hides the element and False shows it. The way back runs the same two steps in reverse order.
Imports System.Windows.Data
Imports System.Windows
Imports System.Windows.Controls

Namespace Converters
    Public Class InverseBooleanToVisibilityConverter
        Implements IValueConverter

        Private Shared ReadOnly Property InverseBooleanConverter As InverseBooleanConverter
            Get
                Return DorsaVel.Converters.ConverterHandlerExtension.GetValueConverter(Of InverseBooleanConverter)()
            End Get
        End Property

        Private Shared ReadOnly Property BooleanToVisibilityConverter As BooleanToVisibilityConverter
            Get
                Return DorsaVel.Converters.ConverterHandlerExtension.GetValueConverter(Of BooleanToVisibilityConverter)()
            End Get
        End Property

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            Return BooleanToVisibilityConverter.Convert(InverseBooleanConverter.Convert(value, Nothing, parameter, Nothing), Nothing, Nothing, Nothing)
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' BooleanToVisibilityConverter.ConvertBack yields True only for Visible. After the
            ' negation, Visible comes back as False, and Collapsed or Hidden come back as True.
            Return InverseBooleanConverter.ConvertBack(BooleanToVisibilityConverter.ConvertBack(value, Nothing, parameter, Nothing), Nothing, Nothing, Nothing)
        End Function

    End Class

End Namespace
