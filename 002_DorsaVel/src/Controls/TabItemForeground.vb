Namespace Controls
''' <summary>
''' Header text of a tab that takes the tab's foreground, so it follows the theme's selected/unselected
''' colours.
''' </summary>
Public Class TabItemForeground
    Inherits TextBlock

    Public Sub New()
        SetBinding(ForegroundProperty, New Binding(NameOf(Foreground)) With {.RelativeSource = New RelativeSource(RelativeSourceMode.FindAncestor, GetType(TabItem), 1)})
    End Sub
End Class
End Namespace
