Namespace Controls
''' <summary>
''' A check box whose text is TextoDestacado and whose tooltip is the help AyudaContenido.
''' </summary>
Public Class CheckBoxConTexto
    Inherits CheckBox

    ''' <summary>
    ''' Each new TextoDestacado is pushed into Content. A Content set directly stays only until
    ''' TextoDestacado changes again, so the two can differ.
    ''' </summary>
    Public Shared ReadOnly TextoDestacadoProperty As DependencyProperty = DependencyProperty.Register("TextoDestacado", GetType(String), GetType(CheckBoxConTexto), New FrameworkPropertyMetadata(Nothing, Sub(d, e) DirectCast(d, CheckBoxConTexto).Content = e.NewValue))
    ''' <summary>
    ''' AyudaContenido is copied into ToolTip the same way. A ToolTip set directly is replaced by
    ''' the next AyudaContenido change.
    ''' </summary>
    Public Shared ReadOnly AyudaContenidoProperty As DependencyProperty = DependencyProperty.Register("AyudaContenido", GetType(Object), GetType(CheckBoxConTexto), New FrameworkPropertyMetadata(Nothing, Sub(d, e) DirectCast(d, CheckBoxConTexto).ToolTip = e.NewValue))

    Public Property TextoDestacado As String
        Get
            Return GetValue(TextoDestacadoProperty)
        End Get
        Set(value As String)
            SetValue(TextoDestacadoProperty, value)
        End Set
    End Property

    Public Property AyudaContenido As Object
        Get
            Return GetValue(AyudaContenidoProperty)
        End Get
        Set(value As Object)
            SetValue(AyudaContenidoProperty, value)
        End Set
    End Property
End Class
End Namespace
