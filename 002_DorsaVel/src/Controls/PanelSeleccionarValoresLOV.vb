' Dialog panel that lets the user pick values for one business object. It seeds `ControlValores`
' with the caller's current selection, and `SelectedValues` reads the control's selection back
' after the panel closes.
Imports System.Threading.Thread
Imports System.Windows

Imports ValmeZo
Imports Crono.Sql

Namespace Controls
    Partial Public Class PanelSeleccionarValoresLOV
        Inherits Paneles.PanelBase
        Public Property [Object] As ICommonBusinessItem

        Public Sub New(obj As ICommonBusinessItem, selectedValues As IEnumerable(Of Object))
            MyBase.New(ValmeZo.Language.Literals.SelectValues)

            InitializeComponent()

            ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
            Me.Object = obj
            Me.StartSize = New Size(275, 400)
            Me.AcceptIconVisible = False
            Me.DataContext = New Clon(Me)
            ' Must come after `InitializeComponent`, because `ControlValores` is created there.
            Me.ControlValores.SelectedValues = selectedValues
        End Sub


        Public Function SelectedValues() As IEnumerable(Of Object)
            Return ControlValores.SelectedValues
        End Function
    End Class

End Namespace
