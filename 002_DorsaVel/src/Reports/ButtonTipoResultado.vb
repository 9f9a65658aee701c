Imports DorsaVel.Paneles

Namespace Reports
''' <summary>
''' The button of a result type of the filter panel (TipoResultado, e.g. MostrarResultado: show the
''' result). Its text is the Literals text of the type; pressing it accepts the panel it is in, so
''' the filter is applied and its result shown.
''' </summary>
Public Class ButtonTipoResultado
    Inherits Button

    Public Shared ReadOnly TipoResultadoProperty As DependencyProperty = DependencyProperty.Register("TipoResultado", GetType(String), GetType(ButtonTipoResultado), New FrameworkPropertyMetadata(Nothing, AddressOf OnTipoResultadoChanged))

    Public Property TipoResultado As String
        Get
            Return GetValue(TipoResultadoProperty)
        End Get
        Set(value As String)
            SetValue(TipoResultadoProperty, value)
        End Set
    End Property

    Private Shared Sub OnTipoResultadoChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim key = CStr(e.NewValue)
        Dim text = If(String.IsNullOrEmpty(key), Nothing, ValmeZo.Language.Literals.ResourceManager.GetString(key, ValmeZo.Language.Literals.Culture))
        DirectCast(d, ButtonTipoResultado).Content = If(text, If(key = "MostrarResultado", ValmeZo.Language.Literals.ShowResult, key))
    End Sub

    Protected Overrides Sub OnClick()
        MyBase.OnClick()
        ' The panel is hosted inside a VentanaBase, whose accept saves and closes it.
        Me.VisualTreeAncestor(Of VentanaBase)()?.OnAccept()
    End Sub
End Class
End Namespace
