Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Etiqueta.TextoKey="Name" on a content control (button, label...): its content is the literal named
''' so in the current UI language (the key itself when the resources have no such text).
''' </summary>
Public Class Etiqueta

    Public Shared ReadOnly TextoKeyProperty As DependencyProperty = DependencyProperty.RegisterAttached("TextoKey",
        GetType(String), GetType(Etiqueta), New PropertyMetadata(Nothing, AddressOf OnTextoKeyChanged))

    Public Shared Function GetTextoKey(d As DependencyObject) As String
        Return d.GetValue(TextoKeyProperty)
    End Function

    Public Shared Sub SetTextoKey(d As DependencyObject, value As String)
        d.SetValue(TextoKeyProperty, value)
    End Sub

    Private Shared Sub OnTextoKeyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim text = TextOf(CStr(e.NewValue))
        If TypeOf d Is ContentControl Then
            DirectCast(d, ContentControl).Content = text
        ElseIf TypeOf d Is TextBlock Then
            DirectCast(d, TextBlock).Text = text
        End If
    End Sub

    Friend Shared Function TextOf(key As String) As String
        If String.IsNullOrEmpty(key) Then Return String.Empty
        Return If(ValmeZo.Language.Literals.ResourceManager.GetString(key, ValmeZo.Language.Literals.Culture), key)
    End Function

End Class
