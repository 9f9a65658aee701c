Imports System.Globalization
Imports System.Windows.Markup

Namespace Helpers
''' <summary>
''' {helpers:BooleanToVisibilityConverter}: Visible when the value is True or, with a ConverterParameter,
''' when the value equals the parameter (an enum value, for example). Otherwise Hidden, or Collapsed when
''' built as {helpers:BooleanToVisibilityConverter True}.
''' </summary>
Public Class BooleanToVisibilityConverter
    Inherits MarkupExtension
    Implements IValueConverter

    Public Property Collapse As Boolean

    Public Sub New()
    End Sub

    Public Sub New(collapse As Boolean)
        Me.Collapse = collapse
    End Sub

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return Me
    End Function

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim visible As Boolean
        If parameter IsNot Nothing Then
            visible = value IsNot Nothing AndAlso (value.Equals(parameter) OrElse String.Equals(value.ToString, parameter.ToString, StringComparison.OrdinalIgnoreCase))
        Else
            visible = TypeOf value Is Boolean AndAlso CBool(value)
        End If
        Return If(visible, Visibility.Visible, If(Collapse, Visibility.Collapsed, Visibility.Hidden))
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim visible = TypeOf value Is Visibility AndAlso CType(value, Visibility) = Visibility.Visible
        If parameter IsNot Nothing Then Return If(visible, parameter, Binding.DoNothing)
        Return visible
    End Function
End Class
End Namespace
