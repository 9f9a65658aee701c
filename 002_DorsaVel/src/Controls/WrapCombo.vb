Namespace Controls
''' <summary>
''' A form row whose editor is a combo box over Seleccion; the item picked is Entrada. Items with a
''' Name property are shown by their name.
''' </summary>
Public Class WrapCombo
    Inherits WrapRow

    Protected Overrides Function CrearEditor() As FrameworkElement
        Dim combo As New ComboBox
        Dim primero = Seleccion?.Cast(Of Object).FirstOrDefault
        If primero IsNot Nothing AndAlso primero.GetType.GetProperty("Name") IsNot Nothing Then combo.DisplayMemberPath = "Name"
        combo.SetBinding(ComboBox.ItemsSourceProperty, New Binding(NameOf(Seleccion)) With {.Source = Me})
        combo.SetBinding(ComboBox.SelectedItemProperty, EnlaceEntrada)
        Return combo
    End Function
End Class
End Namespace
