Namespace Controls
Partial Public Class ValueEditor

    ''' <summary>
    ''' Shown with the editor.
    ''' </summary>
    Public Shared ReadOnly LabelProperty As DependencyProperty = DependencyProperty.Register("Label", GetType(String), GetType(ValueEditor))

    ''' <summary>
    ''' Another name of Value (views bind either): both always hold the same object.
    ''' </summary>
    Public Shared ReadOnly InstanceProperty As DependencyProperty = DependencyProperty.Register("Instance", GetType(Object), GetType(ValueEditor), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))

    ''' <summary>
    ''' The caption shown with the editor.
    ''' </summary>
    Public Property Label As String
        Get
            Return GetValue(LabelProperty)
        End Get
        Set(value As String)
            SetValue(LabelProperty, value)
        End Set
    End Property

    Public Property Instance As Object
        Get
            Return GetValue(InstanceProperty)
        End Get
        Set(value As Object)
            SetValue(InstanceProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Keeps Value and Instance equal whichever of them changes.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        If e.Property Is ValueProperty AndAlso Not Equals(Instance, e.NewValue) Then
            ' SetCurrentValue keeps any binding on Instance in place; the resulting change of
            ' Instance comes back here, finds Value equal, and stops.
            SetCurrentValue(InstanceProperty, e.NewValue)
        ElseIf e.Property Is InstanceProperty AndAlso Not Equals(Value, e.NewValue) Then
            ' The same applies the other way: a change of Instance sets Value once, and the echo
            ' finds both equal.
            SetCurrentValue(ValueProperty, e.NewValue)
        End If
    End Sub

End Class
End Namespace
