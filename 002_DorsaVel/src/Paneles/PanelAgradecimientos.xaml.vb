' Fixed-size acknowledgments panel with no accept or cancel buttons.
Imports System.Windows
Imports System.Windows.Navigation
Imports ValmeZo

Namespace Paneles
Public Class PanelAgradecimientos : Inherits PanelBase

	Public Sub New()
		MyBase.New(ValmeZo.Language.Literals.Acknowledgment)

		Me.InitializeComponent()

		Me.StartSize = New Size(365, 385)
		Me.AcceptIconVisible = False
		Me.MostrarBtnCancelar = False
		Me.MostrarBtnAceptar = False
		Me.IsHeightSizable = False
		Me.IsWidthSizable = False
	End Sub

	''' <summary>
	''' Hyperlink RequestNavigate handler that calls Start on the requested Uri.
	''' </summary>
	Private Sub OpenWeb(sender As Object, e As RequestNavigateEventArgs)
		e.Uri.Start
	End Sub

End Class
End Namespace
