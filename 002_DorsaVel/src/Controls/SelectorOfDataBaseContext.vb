Namespace Controls
''' <summary>
''' The field choosing the database connection of a context: a <see cref="CampoDataSource"/> whose
''' value is also bound as Context.
''' </summary>
Public Class SelectorOfDataBaseContext
    Inherits CampoDataSource

    ''' <summary>
    ''' Mirrors Value, the connection chosen in the field, so either side can be bound two-way.
    ''' </summary>
    Public Shared ReadOnly ContextProperty As DependencyProperty = DependencyProperty.Register("Context", GetType(Object), GetType(SelectorOfDataBaseContext), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnContextChanged))

    Public Property Context As Object
        Get
            Return GetValue(ContextProperty)
        End Get
        Set(value As Object)
            SetValue(ContextProperty, value)
        End Set
    End Property

    Private Shared Sub OnContextChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim selector = DirectCast(d, SelectorOfDataBaseContext)
        ' The Equals check ends the exchange: setting Value runs OnValueChanged, which finds
        ' Context already equal and leaves it.
        If Not Equals(selector.Value, e.NewValue) Then selector.Value = e.NewValue
    End Sub

    Protected Overrides Sub OnValueChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnValueChanged(e)
        ' SetCurrentValue changes Context without replacing a binding set on it, so the new value
        ' can still flow to the bound source.
        If Not Equals(Context, Value) Then SetCurrentValue(ContextProperty, Value)
    End Sub
End Class
End Namespace
