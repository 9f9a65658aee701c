Imports System.Windows.Markup

Namespace Resources
''' <summary>
''' Localized texts in XAML: {res:Language Text={x:Static ...}} gives the text, and the attached
''' res:Language.Text="{x:Static ...}" sets it on a TextBlock (or as the Content of a ContentControl).
''' </summary>
<MarkupExtensionReturnType(GetType(String))>
Public Class Language
    Inherits MarkupExtension

    Public Property Text As String

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return If(Text, String.Empty)
    End Function

    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.RegisterAttached("Text", GetType(String), GetType(Language), New PropertyMetadata(Nothing, AddressOf OnTextChanged))

    Public Shared Function GetText(element As DependencyObject) As String
        Return CStr(element.GetValue(TextProperty))
    End Function

    Public Shared Sub SetText(element As DependencyObject, value As String)
        element.SetValue(TextProperty, value)
    End Sub

    Private Shared Sub OnTextChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        If TypeOf d Is TextBlock Then
            DirectCast(d, TextBlock).Text = CStr(e.NewValue)
        ElseIf TypeOf d Is ContentControl Then
            DirectCast(d, ContentControl).Content = e.NewValue
        End If
    End Sub
End Class
End Namespace
