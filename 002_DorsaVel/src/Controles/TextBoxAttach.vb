Namespace Controles
''' <summary>
''' TextBoxAttach.AttachAcceptReturn="True": pressing Return in the text box first writes its text to the
''' bound source, so the window's default (accept) button, which Return then presses, sees the typed value.
''' </summary>
Public NotInheritable Class TextBoxAttach

    Public Shared ReadOnly AttachAcceptReturnProperty As DependencyProperty = DependencyProperty.RegisterAttached("AttachAcceptReturn", GetType(Boolean), GetType(TextBoxAttach), New PropertyMetadata(False, AddressOf OnAttachAcceptReturnChanged))

    Public Shared Function GetAttachAcceptReturn(element As DependencyObject) As Boolean
        Return CBool(element.GetValue(AttachAcceptReturnProperty))
    End Function

    Public Shared Sub SetAttachAcceptReturn(element As DependencyObject, value As Boolean)
        element.SetValue(AttachAcceptReturnProperty, value)
    End Sub

    Private Shared Sub OnAttachAcceptReturnChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim tb = TryCast(d, TextBox)
        If tb Is Nothing Then Return
        RemoveHandler tb.PreviewKeyDown, AddressOf OnPreviewKeyDown
        If CBool(e.NewValue) Then AddHandler tb.PreviewKeyDown, AddressOf OnPreviewKeyDown
    End Sub

    Private Shared Sub OnPreviewKeyDown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Return OrElse e.Key = Key.Enter Then
            DirectCast(sender, TextBox).GetBindingExpression(TextBox.TextProperty)?.UpdateSource()
        End If
    End Sub
End Class
End Namespace
