''' <summary>
''' A form: its fields (PropertyGrid rows, groups, selectors) one under the other, labels aligned
''' across the rows of one form.
''' </summary>
Public Class ControlSydadexForm
    Inherits StackPanel

    Public Sub New()
        Orientation = Orientation.Vertical
        Margin = New Thickness(3)
        Grid.SetIsSharedSizeScope(Me, True)
    End Sub
End Class
