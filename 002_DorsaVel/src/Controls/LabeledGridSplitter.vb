Namespace Controls
''' <summary>
''' A grid splitter that shows a caption (Text) along it.
''' </summary>
Public Class LabeledGridSplitter
    Inherits GridSplitter

    ''' <summary>
    ''' Shown centred on the splitter by the template built in the shared constructor.
    ''' </summary>
    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(LabeledGridSplitter))
    ''' <summary>
    ''' Horizontal resizes rows and Vertical resizes columns; the callback runs only when the value
    ''' changes, so with the default Vertical, ResizeDirection keeps the GridSplitter default.
    ''' </summary>
    Public Shared ReadOnly OrientationProperty As DependencyProperty = DependencyProperty.Register("Orientation", GetType(Orientation), GetType(LabeledGridSplitter), New FrameworkPropertyMetadata(System.Windows.Controls.Orientation.Vertical, Sub(d, e) DirectCast(d, LabeledGridSplitter).ResizeDirection = If(CType(e.NewValue, System.Windows.Controls.Orientation) = System.Windows.Controls.Orientation.Horizontal, GridResizeDirection.Rows, GridResizeDirection.Columns)))

    ''' <summary>
    ''' Replaces the default template of every instance: a Border taking the splitter's Background
    ''' around a centred TextBlock bound to Text.
    ''' </summary>
    Shared Sub New()
        Dim border As New FrameworkElementFactory(GetType(Border))
        border.SetValue(System.Windows.Controls.Border.BackgroundProperty, New TemplateBindingExtension(BackgroundProperty))
        Dim text As New FrameworkElementFactory(GetType(TextBlock))
        text.SetValue(TextBlock.TextProperty, New TemplateBindingExtension(TextProperty))
        text.SetValue(TextBlock.HorizontalAlignmentProperty, HorizontalAlignment.Center)
        text.SetValue(TextBlock.VerticalAlignmentProperty, VerticalAlignment.Center)
        border.AppendChild(text)
        ' Overriding the Template metadata makes this template the default for the type; a
        ' Template set on an instance still wins.
        TemplateProperty.OverrideMetadata(GetType(LabeledGridSplitter), New FrameworkPropertyMetadata(New ControlTemplate(GetType(LabeledGridSplitter)) With {.VisualTree = border}))
    End Sub

    Public Property Text As String
        Get
            Return GetValue(TextProperty)
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Horizontal: the splitter spans the columns and resizes rows; Vertical: the other way round.
    ''' </summary>
    Public Property Orientation As Orientation
        Get
            Return GetValue(OrientationProperty)
        End Get
        Set(value As Orientation)
            SetValue(OrientationProperty, value)
        End Set
    End Property
End Class
End Namespace
