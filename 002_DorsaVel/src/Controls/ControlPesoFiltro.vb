Namespace Controls
''' <summary>
''' The summary of the filter being edited: the readable text of the DataContext's CurrentPredicate
''' (what the filter keeps), updated as the filter changes.
''' </summary>
Public Class ControlPesoFiltro
    Inherits ContentControl

    Public Sub New()
        IsTabStop = False
        SetBinding(ContentProperty, New Binding("CurrentPredicate.ReadableString") With {.Mode = BindingMode.OneWay})
    End Sub
End Class
End Namespace
