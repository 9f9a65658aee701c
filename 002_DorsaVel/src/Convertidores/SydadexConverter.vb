Imports System.Globalization
Imports System.Windows.Markup

Namespace Convertidores
''' <summary>
''' {SydadexConverter ConverterType=Equal}: compares the value, as text, with ConverterParameter.
''' ConverterType Equal (the default) gives True when they match, NotEqual when they differ, IsNull /
''' IsNotNull test the value and Not negates a Boolean. For a Visibility target the result is
''' Visible or Collapsed.
''' </summary>
<MarkupExtensionReturnType(GetType(IValueConverter))>
Public Class SydadexConverter
    Inherits MarkupExtension
    Implements IValueConverter

    Public Property ConverterType As String = "Equal"

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return Me
    End Function

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim iguales = String.Equals($"{value}", $"{parameter}", StringComparison.OrdinalIgnoreCase)
        Dim result As Boolean
        Select Case If(ConverterType, "Equal")
            Case "NotEqual"
                result = Not iguales
            Case "IsNull"
                result = value Is Nothing
            Case "IsNotNull"
                result = value IsNot Nothing
            Case "Not"
                result = Not CBool(If(value, False))
            Case Else
                result = iguales
        End Select
        If targetType Is GetType(Visibility) Then Return If(result, Visibility.Visible, Visibility.Collapsed)
        Return result
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        If ConverterType = "Not" Then Return Not CBool(If(value, False))
        Return Binding.DoNothing
    End Function
End Class
End Namespace
