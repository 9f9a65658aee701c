' Lists registered servers and lets the user create, edit or delete them, and add a single demo
' server. The New button either creates a server directly or opens a popup offering a new server
' or the demo server, depending on whether a demo server is already listed. Creating and editing
' are handed to the registered-server panel together with the list and the Environment context.
' Every action that can change the list then refreshes the demo command's availability, so its
' enabled state follows the list's contents.
Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Xpf.Bars
Imports ValmeZo
Imports Sydadex.Sql

Namespace Controls
	Public Class ListViewRegisteredServers
		Inherits ListViewBase(Of RegisteredServer)

		Public Const RegisteredServerDataTemplateKey As String = "RegisteredServer"
	
		Shared Sub New()

			'Configurar la vista en la plantilla
			OverrideTemplate(GetType(ListViewRegisteredServers))

			'Configurar el datatemplate
			Dim dict As ResourceDictionary = New ResourceDictionary() With {.Source = New System.Uri("pack://application:,,,/DorsaVel;component/Themes/ServidorRegistradoTemplate.xaml", UriKind.Absolute)}
			' The item template is read by its key from the resource dictionary loaded just above,
			' rather than built in code.
			ItemTemplatePropertyKey.OverrideMetadata(GetType(ListViewRegisteredServers), New FrameworkPropertyMetadata(dict(RegisteredServerDataTemplateKey)))

		End Sub

		Public Sub New()
			' Both toolbar commands and the popup use the same command instances, so one
			' availability check covers both places.
			ListViewCommands = {NewItemCommand, AddDemoServerCommand}
			EditCommand.Name = ValmeZo.Language.Literals.EditServer
			PopupNew = DXFunctions.CrearPopUpMenu({NewItemCommand, AddDemoServerCommand})
			PopupNew.Placement = Primitives.PlacementMode.Bottom
		End Sub

		Public Property Environment As IEngineContext
			Get
				Return GetValue(EnvironmentProperty)
			End Get
			Set(value As IEngineContext)
				SetValue(EnvironmentProperty, value)
			End Set
		End Property
		Public Shared ReadOnly EnvironmentProperty As DependencyProperty = DependencyProperty.Register("Environment", GetType(IEngineContext), GetType(ListViewRegisteredServers))


		Public ReadOnly Property ButtonNewCommand As New Comando(Sub() ButtonNewClicked())
		''' <summary>
		''' The demo command can run only while no listed server is a demo server; a null list
		''' counts as empty, and null entries are skipped.
		''' </summary>
		Public ReadOnly Property AddDemoServerCommand As Comando = New Comando(ValmeZo.Language.Literals.AddServerSydadexExamples, Sub() AddDemoServer(), Function() DataTarget.EmptyIfNull.SkipNulls.Any(Function(rs) rs.IsDemo) = False) With {.Icono = Recursos.BitmapImage("/Resources/img/16x16/server_unknown.png")}

		Public Overrides ReadOnly Property Caption As String
			Get
				Return ValmeZo.Language.Literals.RegisteredServersColon
			End Get
		End Property

		Public Overrides Sub OnItemsChanged()
			MyBase.OnItemsChanged()
			AddDemoServerCommand.RaiseCanExecuteChanged()
		End Sub

		Private PopupNew As PopupMenu
		Private WithEvents _ButtonNew As System.Windows.Controls.Button
		Public Overrides Sub OnApplyTemplate()

			MyBase.OnApplyTemplate()

			' The template must contain a Button named PART_BtnNew, because the command is
			' assigned to it without a null check.
			_ButtonNew = FindTemplateElement(Of Button)("PART_BtnNew")

			_ButtonNew.Command = ButtonNewCommand

		End Sub

		''' <summary>
		''' Clearing the context menu on each press means a popup attached by an earlier click is
		''' not carried into the next one; ButtonNewClicked attaches it again only when needed.
		''' </summary>
		Private Sub OnButtonNewClick() Handles _ButtonNew.PreviewMouseDown

			BarManager.SetDXContextMenu(_ButtonNew, Nothing)

		End Sub

		Public Sub ButtonNewClicked()
			' Once a demo server exists, the popup would offer only one usable choice, so a new
			' server is created directly.
			If DataTarget.EmptyIfNull.SkipNulls.Any(Function(rs) rs.IsDemo) Then
				NewItem()
			Else
				BarManager.SetDXContextMenu(_ButtonNew, PopupNew)
				PopupNew.IsOpen = True
			End If
		End Sub


		Public Overrides Sub NewItem()

			' The panel receives the list itself, so the list can change here, and the demo
			' command's state is refreshed afterwards.
			CreateNewItem()
			AddDemoServerCommand.RaiseCanExecuteChanged()

		End Sub

		Protected Overrides Function CreateNewItem() As RegisteredServer

			' The result is always Nothing, so nothing is added from the return value; the panel
			' gets the list and environment directly.
			Paneles.PanelRegisteredServer.CreateNewRegisteredServer(DataTarget, Environment)
			Return Nothing

		End Function

		Private Sub AddDemoServer()
			Dim demoServer As RegisteredServer = RegisteredServer.DemoServer()
			' If no demo server can be produced, the list and the command state are left
			' unchanged.
			If demoServer IsNot Nothing Then
				DataTarget.Add(demoServer)
				AddDemoServerCommand.RaiseCanExecuteChanged()
			End If

		End Sub

		Public Overrides Sub Edit(ByVal server As RegisteredServer)

			EditItem(server)
			AddDemoServerCommand.RaiseCanExecuteChanged()

		End Sub

		Public Overrides Sub Delete(ByVal server As RegisteredServer)

			DataTarget.Remove(server)
			AddDemoServerCommand.RaiseCanExecuteChanged()

		End Sub

		Protected Overrides Function EditItem(ByVal item As RegisteredServer) As RegisteredServer

			Paneles.PanelRegisteredServer.Edit(item, DataTarget, Environment)
			Return Nothing

		End Function

	End Class
End Namespace
