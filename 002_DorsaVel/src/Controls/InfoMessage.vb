Namespace Controls
''' <summary>
''' A titled message attached to an element (as its Tag, e.g. the explanation of a text); bindings
''' in it see the DataContext of the element that holds it.
''' </summary>
Public Class InfoMessage
    Inherits Freezable

    Public Shared ReadOnly TitleProperty As DependencyProperty = DependencyProperty.Register("Title", GetType(String), GetType(InfoMessage))
    Public Shared ReadOnly MessageProperty As DependencyProperty = DependencyProperty.Register("Message", GetType(Object), GetType(InfoMessage))

    Public Property Title As String
        Get
            Return GetValue(TitleProperty)
        End Get
        Set(value As String)
            SetValue(TitleProperty, value)
        End Set
    End Property

    Public Property Message As Object
        Get
            Return GetValue(MessageProperty)
        End Get
        Set(value As Object)
            SetValue(MessageProperty, value)
        End Set
    End Property

    Protected Overrides Function CreateInstanceCore() As Freezable
        Return New InfoMessage
    End Function

    Public Overrides Function ToString() As String
        Return If(String.IsNullOrEmpty(Title), $"{Message}", $"{Title}: {Message}")
    End Function
End Class
End Namespace
