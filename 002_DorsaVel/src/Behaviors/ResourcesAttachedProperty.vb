' Exposes an element's Resources dictionary as an attached dependency property, so it can be
' assigned where only dependency properties are accepted, such as style setters; the change
' callback copies each new dictionary onto Resources.
Imports System.Windows
Namespace Behaviors
Public NotInheritable Class ResourcesAttachedProperty
    Public Shared ReadOnly ResourcesProperty As DependencyProperty = DependencyProperty.RegisterAttached("Resources", GetType(ResourceDictionary), GetType(ResourcesAttachedProperty), New FrameworkPropertyMetadata(New PropertyChangedCallback(AddressOf OnResourcesChanged)))

    ''' <summary>
    ''' Both accessors work on Resources directly rather than through the attached property.
    ''' </summary>
    Public Shared Function GetResources(item As FrameworkElement) As ResourceDictionary
        Return item.Resources
    End Function

    Public Shared Sub SetResources(item As FrameworkElement, value As ResourceDictionary)
        item.Resources = value
    End Sub

    Private Shared Sub OnResourcesChanged(item As FrameworkElement, e As DependencyPropertyChangedEventArgs)
        item.Resources = CType(e.NewValue, ResourceDictionary)
    End Sub

End Class
End Namespace
