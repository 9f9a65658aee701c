' Provides a leaf node that inserts a piece of text into a formula panel, either on double-click
' or as a plain-string drag.
Imports ValmeZo
Imports Crono.Sql
Imports System
Imports System.Windows

Namespace Reports
	Public Class NodoICrono
		Inherits Nodo

		Private ReadOnly Panel As IPanelFormula
		Private ReadOnly PasarAFormulaCommand As Comando = New Comando(ValmeZo.Language.Literals.PassToFormula, Sub() PasarAFormula)

		''' <summary>
		''' Un nuevo nodo icrono
		''' </summary>
		''' <param name="t">Texto a</param>
		Public Sub New(ByVal t As String, ByVal i As System.Windows.Media.ImageSource, ByVal p As IPanelFormula)
			Panel = p
			Texto = t
			' The node displays t unchanged, but double-click and drag both deliver the
			' EncorchetaSiToca form.
			TextoDrop = t.EncorchetaSiToca
			Icono = i
			ComandoDobleClick = PasarAFormulaCommand
		End Sub

		Private Sub PasarAFormula()
			Panel.AgregarTexto(TextoDrop)
		End Sub

		Protected Overrides Sub NodoPreviewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
			' Unlike NodoCronoObjetoExtendido, the drag carries only the string, with no typed
			' object attached.
			If DragDropHelper.CanDoDragDrop(e) = False OrElse ComandoDobleClick Is Nothing Then Exit Sub
			DragDropHelper.DoDragDrop(DataFormats.StringFormat, TextoDrop)
		End Sub
	End Class
End Namespace
