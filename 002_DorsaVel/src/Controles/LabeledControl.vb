Namespace Controles
''' <summary>
''' A value shown with its label in front: Label is the caption, Content the value.
''' </summary>
Public Class LabeledControl
    Inherits HeaderedContentControl

    ''' <summary>
    ''' Label is separate from the inherited Header. OnLabelChanged copies each new Label value into
    ''' Header, and Header is what the template shows. A value set straight on Header is overwritten
    ''' the next time Label changes.
    ''' </summary>
    Public Shared ReadOnly LabelProperty As DependencyProperty = DependencyProperty.Register("Label", GetType(Object), GetType(LabeledControl), New FrameworkPropertyMetadata(Nothing, AddressOf OnLabelChanged))

    ''' <summary>
    ''' The template is built in code as a DockPanel. The Header presenter is docked left with 4
    ''' units of right margin. The Content presenter is the last child, so it fills the remaining
    ''' width. Both are centred vertically.
    ''' </summary>
    Shared Sub New()
        Dim panel As New FrameworkElementFactory(GetType(DockPanel))
        Dim header As New FrameworkElementFactory(GetType(ContentPresenter))
        header.SetValue(DockPanel.DockProperty, Dock.Left)
        header.SetValue(ContentPresenter.ContentSourceProperty, "Header")
        header.SetValue(FrameworkElement.MarginProperty, New Thickness(0, 0, 4, 0))
        header.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center)
        panel.AppendChild(header)
        Dim content As New FrameworkElementFactory(GetType(ContentPresenter))
        content.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center)
        panel.AppendChild(content)
        ' Overriding the default of TemplateProperty gives every LabeledControl this layout,
        ' unless a style or a local value supplies another template.
        TemplateProperty.OverrideMetadata(GetType(LabeledControl), New FrameworkPropertyMetadata(New ControlTemplate(GetType(LabeledControl)) With {.VisualTree = panel}))
    End Sub

    Public Property Label As Object
        Get
            Return GetValue(LabelProperty)
        End Get
        Set(value As Object)
            SetValue(LabelProperty, value)
        End Set
    End Property

    Private Shared Sub OnLabelChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, LabeledControl).Header = e.NewValue
    End Sub
End Class
End Namespace
