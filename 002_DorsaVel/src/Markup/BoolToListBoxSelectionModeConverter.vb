Imports System.Globalization
Imports System.Windows.Markup

Namespace Markup
''' <summary>
''' True (multiple selection allowed) gives SelectionMode.Extended, anything else Single.
''' </summary>
Public Class BoolToListBoxSelectionModeConverter
    Inherits MarkupExtension
    Implements IValueConverter

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        ' Returning itself lets XAML use the converter inline as a markup extension, without
        ' declaring it as a resource.
        Return Me
    End Function

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Only a boxed True gives Extended; False, Nothing or a value of any other type gives
        ' Single.
        Return If(TypeOf value Is Boolean AndAlso CBool(value), SelectionMode.Extended, SelectionMode.Single)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Any SelectionMode but Single gives True, so Multiple reads back as True and later
        ' converts to Extended; a value of any other type gives False.
        Return TypeOf value Is SelectionMode AndAlso CType(value, SelectionMode) <> SelectionMode.Single
    End Function
End Class
End Namespace
