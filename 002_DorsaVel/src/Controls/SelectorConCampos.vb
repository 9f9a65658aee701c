Namespace Controls
''' <summary>
''' Base of the small location editors: a column of labelled fields bound to the edited object
''' (the DataContext of the fields), labels above the field when LabelAlignment is Top, else on its left.
''' </summary>
Public MustInherit Class SelectorConCampos
    Inherits UserControl

    Public Shared ReadOnly LabelAlignmentProperty As DependencyProperty = DependencyProperty.Register("LabelAlignment", GetType(VerticalAlignment), GetType(SelectorConCampos), New FrameworkPropertyMetadata(VerticalAlignment.Center, AddressOf OnLabelAlignmentChanged))

    Protected ReadOnly Campos As New StackPanel

    Protected Sub New()
        Content = Campos
    End Sub

    Public Property LabelAlignment As VerticalAlignment
        Get
            Return GetValue(LabelAlignmentProperty)
        End Get
        Set(value As VerticalAlignment)
            SetValue(LabelAlignmentProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Adds a row: <paramref name="label"/> and a text box bound two-way to <paramref name="path"/> of the
    ''' edited object.
    ''' </summary>
    Protected Function AgregarCampo(label As String, path As String) As TextBox
        Dim row As New DockPanel With {.Margin = New Thickness(0, 1, 0, 1)}
        Dim lbl As New TextBlock With {.Text = label, .MinWidth = 90, .Margin = New Thickness(0, 0, 4, 0)}
        Dim box As New TextBox
        box.SetBinding(TextBox.TextProperty, New Binding(path) With {.Mode = BindingMode.TwoWay, .UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged})
        row.Children.Add(lbl)
        row.Children.Add(box)
        Campos.Children.Add(row)
        ColocarEtiqueta(row)
        Return box
    End Function

    Private Sub ColocarEtiqueta(row As DockPanel)
        Dim lbl = row.Children(0)
        DockPanel.SetDock(lbl, If(LabelAlignment = VerticalAlignment.Top, Dock.Top, Dock.Left))
        lbl.SetValue(VerticalAlignmentProperty, If(LabelAlignment = VerticalAlignment.Top, VerticalAlignment.Bottom, VerticalAlignment.Center))
    End Sub

    Private Shared Sub OnLabelAlignmentChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim s = DirectCast(d, SelectorConCampos)
        For Each row In s.Campos.Children.OfType(Of DockPanel)
            s.ColocarEtiqueta(row)
        Next
    End Sub
End Class
End Namespace
