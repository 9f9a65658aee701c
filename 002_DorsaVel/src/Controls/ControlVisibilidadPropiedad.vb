Namespace Controls
''' <summary>
''' Shows its content (one or more elements) only while Visible is true (a Boolean, or a Visibility that is Visible); otherwise
''' it collapses.
''' </summary>
Public Class ControlVisibilidadPropiedad
    Inherits ItemsControl

    Public Shared ReadOnly VisibleProperty As DependencyProperty = DependencyProperty.Register("Visible", GetType(Object), GetType(ControlVisibilidadPropiedad), New FrameworkPropertyMetadata(True, AddressOf OnVisibleChanged))

    Public Property Visible As Object
        Get
            Return GetValue(VisibleProperty)
        End Get
        Set(value As Object)
            SetValue(VisibleProperty, value)
        End Set
    End Property

    Private Shared Sub OnVisibleChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim visible As Boolean
        If TypeOf e.NewValue Is Visibility Then
            visible = CType(e.NewValue, Visibility) = Visibility.Visible
        ElseIf TypeOf e.NewValue Is Boolean Then
            visible = CBool(e.NewValue)
        Else
            visible = e.NewValue IsNot Nothing
        End If
        DirectCast(d, ControlVisibilidadPropiedad).Visibility = If(visible, Visibility.Visible, Visibility.Collapsed)
    End Sub
End Class
End Namespace
