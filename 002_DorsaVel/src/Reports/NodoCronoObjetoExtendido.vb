' Provides the catalog-object tree node that hands business items to a receiver, either by
' double-click, by context command or by drag and drop. The constructor builds the command list.
' Items get query, expression, highlight and value-list commands, while folders get expand and
' collapse commands. Every node gets the documentation commands. Child nodes are created with the
' same receiver and folder-drag flag, so the whole subtree behaves alike.
Imports ValmeZo
Imports Crono.Sql
Imports ValmeZo.Language
Imports DorsaVel.Controls
Imports DorsaVel.Schema
Imports System.Windows

Namespace Reports

	''' <summary>
	''' Un nodo con la acción de arrastrar con el botón izquierdo
	''' del ratón
	''' </summary>
	Public Class NodoCronoObjetoExtendido
		Inherits NodoCronoObjeto

		''' <summary>
		''' The receiver gets the items. When it also implements IExpressionReceiver, the
		''' calculated-column submenu appears.
		''' </summary>
		Public ReadOnly Receptor As IBusinessItemReceiver
		''' <summary>
		''' This is applied only to folder nodes, as their Dropable flag.
		''' </summary>
		Protected ReadOnly AllowDragFolders As Boolean

#Region "Documentación"
		Protected ReadOnly EditDocumentationCommand As Comando
		Protected ReadOnly OpenDocumentationCommand As Comando
		Protected ReadOnly OpenCatalogDocumentationCommand As Comando = New Comando(ValmeZo.Language.Literals.ShowCatalogDocumentation,
			Sub() Objeto.OpenCatalogDocumentation) With {.Icono = Recursos.BitmapImage("/Resources/img/16x16/about.png")}
#End Region

#Region "Los commandos de árboles "
		Private ReadOnly CloseAllFoldersCommand As Comando = New Comando(Literals.CloseAllFolders, Sub() Me.CloseAllFolders)
		Private ReadOnly CloseAllFoldersButMeCommand As Comando = New Comando(ValmeZo.Language.Literals.CloseOtherFolders, Sub() Me.CloseAllFoldersButMe)
		Private ReadOnly OpenAllSubFoldersCommand As Comando = New Comando(ValmeZo.Language.Literals.OpenAllSubfolder, Sub() Me.OpenSubFolders)
#End Region

#Region "Acciones de doble clic y arrastrar"
		Private ReadOnly PasarAConsultaCommand As Comando = New Comando(ValmeZo.Language.Literals.PassToQuery, Sub() Me.PasarAConsulta())
		''' <summary>
		''' The submenu comes from a lazy iterator. Each entry's visibility is bound to its own
		''' predicate, which is evaluated against Objeto.
		''' </summary>
		Private ReadOnly PasarExpresionAConsultaCommand As Comando = New Comando(ValmeZo.Language.Literals.PassToQueryParenthesesCalculatedColumn,
																				 ReplaceWithCalculationCommands()) With {.BindVisibility = True}
		Private ReadOnly PasarTodosAConsultaCommand As Comando = New Comando(ValmeZo.Language.Literals.PassAllToQuery, Sub() Me.PasarTodosAConsulta())
		Private ReadOnly MarcarObjetosCompatiblesCommand As Comando = New Comando(ValmeZo.Language.Literals.HighlightCompatibleObjects, Sub() Me.MarcarObjetosCompatibles())
		Private ReadOnly ActualizarListaDeValoresCommand As Comando = New Comando(ValmeZo.Language.Literals.UpdateListOfValues, Sub() Me.ActualizarListaDeValores())
#End Region

		Public Sub New(obj As ICommonBusinessItem, receptor As IBusinessItemReceiver, allowDragFolders As Boolean)
			MyBase.New(obj)
			Me.Receptor = receptor
			Objeto = obj
			Me.AllowDragFolders = allowDragFolders
			OpenDocumentationCommand = obj.CreateOpenDocumentationCommand
			' obj must also implement IDocumentable, or DirectCast throws. The edit command is
			' built around the open command so that it can refresh that command.
			EditDocumentationCommand = DirectCast(obj, IDocumentable).CreateEditDocumentationCommand(OpenDocumentationCommand)

			If Comandos Is Nothing Then Comandos = {}

			If Me.Objeto.EsCarpeta = False Then
				Comandos = Comandos.Concat({PasarAConsultaCommand})
				' This check also ensures that the Cast in PassExpressionToQuery succeeds whenever
				' the expression submenu is present.
				If TypeOf Me.Receptor Is IExpressionReceiver Then
					Comandos = Comandos.Concat({PasarExpresionAConsultaCommand})
				End If
				Comandos = Comandos.Concat({
								MarcarObjetosCompatiblesCommand,
								ActualizarListaDeValoresCommand
								})
				ComandoDobleClick = PasarAConsultaCommand
			Else
				' Only folders take their drag permission from allowDragFolders. Item nodes keep
				' whatever Dropable the base class sets.
				Me.Dropable = Me.AllowDragFolders

				Comandos = Comandos.Concat({
								CloseAllFoldersCommand,
								CloseAllFoldersButMeCommand,
								OpenAllSubFoldersCommand
								})
			End If

			' Documentation commands are appended after the type-specific ones, so they always
			' come last in the menu.
			Comandos = Comandos.Concat({OpenDocumentationCommand})
			If Objeto.CommonCatalog.IsDocumentationConfigured Then
				Comandos = Comandos.Concat({EditDocumentationCommand})
			End If
			If Objeto.CommonCatalog.DocumentationUrl IsNot Nothing Then
				Comandos = Comandos.Concat({OpenCatalogDocumentationCommand})
			End If

			' Children recurse into the same class with the same receiver and flag, so behaviour
			' is inherited down the tree.
			ConstructorNodos = Function(ob) New NodoCronoObjetoExtendido(DirectCast(ob, ICommonBusinessItem), receptor, allowDragFolders)
			ToolTip = "xxx"
		End Sub

		Private Sub EditDocumentation()
			If Objeto.EditDocumentation Then OpenDocumentationCommand.RaiseCanExecuteChanged()
		End Sub

#Region "Los comandos de árboles"
		Private Sub CloseAllFolders()
			If Me.PadreReal Is Nothing Then Exit Sub
			' The sub-node sequence is turned into a list first, so the loop walks a fixed
			' snapshot while expansion states change. Only folder nodes are touched.
			For Each nodo In Me.PadreReal.TodosLosSubNodos(Of NodoCronoObjetoExtendido)(False).ToList
				If nodo.Objeto.EsCarpeta Then
					nodo.IsExpanded = False
				End If
			Next
		End Sub

		Private Sub CloseAllFoldersButMe()
			' This node's expansion state is saved and restored, so it keeps its state while the
			' other folders found by CloseAllFolders collapse.
			Dim aux = Me.IsExpanded
			Me.CloseAllFolders()
			Me.IsExpanded = aux
		End Sub

		Private Sub OpenSubFolders()
			If Me.PadreReal Is Nothing Then Exit Sub
			For Each nodo In Me.PadreReal.TodosLosSubNodos(Of NodoCronoObjetoExtendido)(True).ToList
				If nodo.Objeto.EsCarpeta Then
					nodo.IsExpanded = True
				End If
			Next
		End Sub
#End Region

#Region "Doble clic y arrastrar nodos"
		Private Sub PasarAConsulta()
			Receptor.RecibirObjeto(Objeto)
		End Sub
		Private Sub PasarTodosAConsulta()
			' Folders in the selection are skipped. Each remaining node passes its own object, in
			' selection order.
			For Each nodo In Me.TreeView.SelectedItems(Of NodoCronoObjetoExtendido)()
				If Not nodo.Objeto.EsCarpeta Then nodo.PasarAConsulta()
			Next
		End Sub

		Private Sub PassExpressionToQuery(ByVal op As CustomSqlFunctions)
			ExtensionesDeObject_Sql.Cast(Of IExpressionReceiver)(Receptor).ReceiveFunction(Objeto, op)
		End Sub

		Private Sub MarcarObjetosCompatibles()
			Dim tree = TreeViewExtendido()
			If tree IsNot Nothing Then tree.MarcarNodos(AddressOf SeMarcaElNodo)
		End Sub

		Private Sub ActualizarListaDeValores()
			' Selection is cleared and then restored around ForgetListOfValues, so an unselected
			' node stays unselected and a selected one ends selected again.
			Dim aux = Me.IsSelected
			Me.IsSelected = False
			Objeto.ForgetListOfValues()
			Me.IsSelected = aux
		End Sub

		''' <summary>
		''' Folders and nodes of other types are never marked. For an item, the result is whether
		''' the catalog reports a path from this node's object to the other node's object.
		''' </summary>
		Private Function SeMarcaElNodo(ByVal n As Nodo) As Boolean
			Dim no = TryCast(n, NodoCronoObjetoExtendido)
			If no IsNot Nothing AndAlso no.Objeto.EsCarpeta = False Then
				Return Objeto.Catalog.ExisteCamino(Objeto, no.Objeto)
			End If
			Return False
		End Function

		Protected Overrides Sub NodoPreviewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
			' There is no drag support without a helper.
			If DragDropHelper Is Nothing Then Exit Sub
			If DragDropHelper.CanDoDragDrop(e) Then
				'arrastrar
				If Me.EstaCompartiendoSeleccion Then
					'un drag and drop como si fuera multiselección...
					Dim nodes = Me.TreeView.SelectedItems(Of NodoCronoObjetoExtendido)().Where(Function(nodo) nodo.Dropable).ToList
					DragDropHelper.DoMultiDragDrop(DataFormats.Text, nodes.Select(Function(n) n.TextoDrop).ToList, GetType(ICommonBusinessItem), Objeto,
												   nodes.Select(Function(n) n.Objeto).ToList)
				Else
					DragDropHelper.DoDragDrop(DataFormats.Text, TextoDrop, GetType(ICommonBusinessItem), Objeto)
				End If
			End If
		End Sub

#End Region

		''' <summary>
		''' The tooltip is fetched again on every opening. An empty or null result marks the event
		''' handled, which stops the tooltip from showing.
		''' </summary>
		Protected Overrides Sub OnToolTipOpening(e As System.Windows.Controls.ToolTipEventArgs)
			Dim tt = Objeto.GetToolTip
			If tt.IsNullOrEmpty Then
				e.Handled = True
				Exit Sub
			End If
			ToolTip = tt
			MyBase.OnToolTipOpening(e)
		End Sub

#Region "CompoundFunccion"
		''' <summary>
		''' Count and count-distinct are offered for dimensions. The divisions are offered for
		''' numeric, non-date indicators, and year and month for date types.
		''' </summary>
		Private Iterator Function ReplaceWithCalculationCommands() As IEnumerable(Of Comando)
			Yield New Comando(ValmeZo.Language.Literals.CountFemale,
				Sub() PassExpressionToQuery(CustomSqlFunctions.count), Function() Objeto.EsDimension) With {.BindVisibility = True}
			Yield New Comando(ValmeZo.Language.Literals.CountFemaleDistinct,
				Sub() PassExpressionToQuery(CustomSqlFunctions.countdistinct), Function() Objeto.EsDimension) With {.BindVisibility = True}
			' The divisor label is formatted with N0, which adds group separators for the current
			' culture, for example 1,000 in an English culture.
			Yield New Comando(String.Format(ValmeZo.Language.Literals.DivideByParameter, 1000.ToString("N0")),
				Sub() PassExpressionToQuery(CustomSqlFunctions.Divide1000), Function() Objeto.EsIndicador AndAlso Objeto.GetDataType().IsNumericType AndAlso Objeto.GetDataType().IsDateType = False) With {.BindVisibility = True}
			Yield New Comando(String.Format(ValmeZo.Language.Literals.DivideByParameter, 1000000.ToString("N0")),
				Sub() PassExpressionToQuery(CustomSqlFunctions.Divide1000000), Function() Objeto.EsIndicador AndAlso Objeto.GetDataType().IsNumericType AndAlso Objeto.GetDataType().IsDateType = False) With {.BindVisibility = True}
			Yield New Comando(Literals.Year,
				Sub() PassExpressionToQuery(CustomSqlFunctions.Year), Function() Objeto.GetDataType().IsDateType) With {.BindVisibility = True}
			Yield New Comando(Literals.Month,
				Sub() PassExpressionToQuery(CustomSqlFunctions.Month), Function() Objeto.GetDataType().IsDateType) With {.BindVisibility = True}
		End Function
#End Region

	End Class
End Namespace
