''' <summary>
''' Where the preview pane sits: on the right, at the bottom, or hidden.
''' </summary>
Public Enum PreviewLocation
    Right
    Bottom
    None
End Enum
