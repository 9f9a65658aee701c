Namespace Controls
''' <summary>
''' A form row whose editor is a check box bound to Entrada (a Boolean).
''' </summary>
Public Class WrapCheck
    Inherits WrapRow

    Protected Overrides Function CrearEditor() As FrameworkElement
        Dim check As New CheckBox
        check.SetBinding(CheckBox.IsCheckedProperty, EnlaceEntrada)
        Return check
    End Function
End Class
End Namespace
