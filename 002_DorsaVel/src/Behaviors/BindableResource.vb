' Exposes an attached ResourceDictionary that, when set, replaces the element's own Resources.
' This lets a whole dictionary be supplied through binding or style setters.
Imports System.Windows

Namespace Behaviors
Public NotInheritable Class BindableResource

    Public Shared ReadOnly ResourceProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached("Resource",
                                            GetType(ResourceDictionary),
                                            GetType(BindableResource),
                                            New PropertyMetadata(AddressOf OnBindableResourceChanged))

    Public Shared Function GetResource(control As FrameworkElement) As ResourceDictionary
        Return DirectCast(control.GetValue(ResourceProperty), ResourceDictionary)
    End Function

    Public Shared Sub SetResource(control As FrameworkElement, value As ResourceDictionary)
        control.SetValue(ResourceProperty, value)
    End Sub

    Private Shared Sub OnBindableResourceChanged(ByVal obj As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim control As FrameworkElement = TryCast(obj, FrameworkElement)
        If control IsNot Nothing Then
            ' The dictionary is assigned, not merged, so resources previously defined directly on
            ' the element are no longer reachable through Resources.
            control.Resources = CType(e.NewValue, ResourceDictionary)
        End If
    End Sub

End Class
End Namespace
