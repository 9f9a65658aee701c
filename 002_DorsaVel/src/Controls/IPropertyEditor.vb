' Editor contract with change notification, display text, DevExpress bar actions, a type-driven
' editor, double-click handling and value retrieval.
Imports DevExpress.Xpf.Bars

Namespace Controls
    Public Interface IPropertyEditor
        Inherits System.ComponentModel.INotifyPropertyChanged

        ReadOnly Property Text As String

        ReadOnly Property Actions As IEnumerable(Of BarItem)

        Function ShowEditor(t As Type) As Object

        Sub OnDoubleClick()

        Function GetValue() As Object

    End Interface
End Namespace
