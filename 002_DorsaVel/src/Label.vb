Imports System.Windows

''' <summary>
''' A label whose text is the literal named TextoClave in the current UI language (the key itself when
''' the resources have no such text).
''' </summary>
Public Class Label
    Inherits System.Windows.Controls.Label

    Public Shared ReadOnly TextoClaveProperty As DependencyProperty = DependencyProperty.Register("TextoClave",
        GetType(String), GetType(Label), New PropertyMetadata(Nothing, Sub(d, e) DirectCast(d, Label).Content = Etiqueta.TextOf(CStr(e.NewValue))))

    Public Property TextoClave As String
        Get
            Return GetValue(TextoClaveProperty)
        End Get
        Set(value As String)
            SetValue(TextoClaveProperty, value)
        End Set
    End Property

End Class
