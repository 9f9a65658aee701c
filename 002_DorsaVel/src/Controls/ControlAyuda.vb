Namespace Controls
''' <summary>
''' Wraps a control with its help: TextoDestacado is shown bold beside the content and AyudaContenido is
''' the tooltip of the whole.
''' </summary>
Public Class ControlAyuda
    Inherits ContentControl

    ''' <summary>
    ''' Each new AyudaContenido is copied into ToolTip, so it covers both the bold text and the
    ''' content.
    ''' </summary>
    Public Shared ReadOnly AyudaContenidoProperty As DependencyProperty = DependencyProperty.Register("AyudaContenido", GetType(Object), GetType(ControlAyuda), New FrameworkPropertyMetadata(Nothing, AddressOf OnAyudaContenidoChanged))
    ''' <summary>
    ''' TextoDestacado needs no callback, because the template's TextBlock reads it through a
    ''' TemplateBinding.
    ''' </summary>
    Public Shared ReadOnly TextoDestacadoProperty As DependencyProperty = DependencyProperty.Register("TextoDestacado", GetType(String), GetType(ControlAyuda))

    ''' <summary>
    ''' The template is a DockPanel. The bold TextBlock is appended first and docked right, so it
    ''' takes its own width. The ContentPresenter is the last child, so it fills the rest.
    ''' </summary>
    Shared Sub New()
        Dim panel As New FrameworkElementFactory(GetType(DockPanel))
        Dim texto As New FrameworkElementFactory(GetType(TextBlock))
        texto.SetValue(DockPanel.DockProperty, Dock.Right)
        texto.SetValue(TextBlock.FontWeightProperty, FontWeights.Bold)
        texto.SetValue(TextBlock.VerticalAlignmentProperty, VerticalAlignment.Center)
        texto.SetValue(TextBlock.MarginProperty, New Thickness(4, 0, 0, 0))
        texto.SetValue(TextBlock.TextProperty, New TemplateBindingExtension(TextoDestacadoProperty))
        panel.AppendChild(texto)
        ' A ContentPresenter placed in a ControlTemplate with no ContentSource presents the
        ' templated control's Content.
        panel.AppendChild(New FrameworkElementFactory(GetType(ContentPresenter)))
        ' Overriding the default of TemplateProperty gives every ControlAyuda this layout, unless
        ' a style or a local value replaces it.
        TemplateProperty.OverrideMetadata(GetType(ControlAyuda), New FrameworkPropertyMetadata(New ControlTemplate(GetType(ControlAyuda)) With {.VisualTree = panel}))
    End Sub

    Public Property AyudaContenido As Object
        Get
            Return GetValue(AyudaContenidoProperty)
        End Get
        Set(value As Object)
            SetValue(AyudaContenidoProperty, value)
        End Set
    End Property

    Public Property TextoDestacado As String
        Get
            Return GetValue(TextoDestacadoProperty)
        End Get
        Set(value As String)
            SetValue(TextoDestacadoProperty, value)
        End Set
    End Property

    Private Shared Sub OnAyudaContenidoChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, ControlAyuda).ToolTip = e.NewValue
    End Sub
End Class
End Namespace
