' Shows the log of one EngineAction in a window that only the shared Show method can open. Save
' and ViewHtml both render TextLog with the default engine context: Save writes it to a chosen
' HTML file, and ViewHtml writes it to a temporary file and then opens that file.
Imports System.Windows
Imports DorsaVel.Controls
Imports Crono.Sql
Imports ValmeZo

Namespace Paneles
Public Class PanelActionLog : Inherits PanelBase

	Public Property SelectedView As PanelActionLogViews
	Public Property Action As EngineAction
	''' <summary>
	''' The button is enabled only while there is an action with at least one exception, so
	''' ShowError has stack traces to join.
	''' </summary>
	Public ReadOnly Property ShowErrorCommand As New Comando(Sub() ShowError, Function() Action IsNot Nothing AndAlso Action.AllExceptions.Count > 0)
	Public ReadOnly Property UpdateCommand As New Comando(Sub() Update())
	Public ReadOnly Property SaveCommand As New Comando(Sub() Save())
	Public ReadOnly Property ViewHtmlCommand As New Comando(Sub() ViewHtml())

	Private Sub New(action As EngineAction)
		MyBase.New(ValmeZo.Language.Literals.Log)

		Me.InitializeComponent()
		Me.Action = action
		Me.StartSize = New Size(900, 500)
		Me.DataContext = New Clon(Me)
		Me.AcceptIconVisible = False
	End Sub

	Private Sub Save()
		' A cancelled dialog yields Nothing, so nothing is written.
		Dim archivo = SaveFileDialog.SelectFile(NEW SaveFileDialogOptions With {.DefaultFileName = Action.ToString, .Extensions = {FileExtensions.Html}})
		If archivo IsNot Nothing Then archivo.WriteText(Action.TextLog(EngineContext.Default, True))
	End Sub

	Private Sub ShowError()
		' Consecutive stack traces end up separated by two blank lines.
		Dim str = vbCrLf & vbCrLf & vbCrLf
		PanelTexto.Show(String.Join(str, Action.AllExceptions.Select(Function(ex) ex.FullStackTrace)), True)
	End Sub

	Private Sub ViewHtml()
		Dim f = TempDirectory.GetTempFile(FileExtensions.Html)
		f.WriteText(Action.TextLog(EngineContext.Default, True))
		f.Start
	End Sub

	Private Sub Update()
		If treeViewLogs.NodoPadre IsNot Nothing Then treeViewLogs.NodoPadre.Actualizar
	End Sub

	Public Shared Sub Show(action As EngineAction)
		VentanaBase.MostrarVentana(New PanelActionLog(action))
	End Sub

End Class
End Namespace
