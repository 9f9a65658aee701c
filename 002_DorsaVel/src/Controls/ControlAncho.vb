Namespace Controls
''' <summary>
''' The label in front of a field: a fixed minimum width, so the fields of a form line up.
''' </summary>
Public Class ControlAncho
    Inherits Label

    Shared Sub New()
        MinWidthProperty.OverrideMetadata(GetType(ControlAncho), New FrameworkPropertyMetadata(150.0))
        VerticalContentAlignmentProperty.OverrideMetadata(GetType(ControlAncho), New FrameworkPropertyMetadata(VerticalAlignment.Center))
    End Sub
End Class
End Namespace
