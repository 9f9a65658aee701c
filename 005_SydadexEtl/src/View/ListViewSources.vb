' Lists the project's sources, which may be data connections or catalog definitions, using an item
' template loaded from a XAML resource dictionary. The template's New button opens a popup menu
' offering a new connection or a new catalog, and each choice adds the picked item directly
' through AddItem. That is why CreateNewItem returns Nothing. Only IDataSource items can be
' edited, through the same data source panel given the current item as its default. Deletion asks
' for confirmation first.
Namespace View

	Public Class ListViewSources
		Inherits DorsaVel.Controls.ListViewBase(Of ISource)

		Public Const SourceDataTemplateKey As String = "Source"

		Public Shared ReadOnly ProjectProperty As DependencyProperty = DependencyProperty.Register("Project", GetType(Proyecto), GetType(ListViewSources))

		Private PopupNew As DevExpress.Xpf.Bars.PopupMenu
		Private ReadOnly OpenPopupCommand As New DorsaVel.Comando(AddressOf OpenPopup)
		Private _NewConnectionCommand As New DorsaVel.Comando(Common.Language.Literals.NewConnection, Sub() NewConnection(), Nothing)
		''' <summary>
		''' The edit command's check passes only for items that are IDataSource. Catalog definitions
		''' therefore never reach EditItem through it.
		''' </summary>
		Private _EditConnectionCommand As New DorsaVel.Comando(Common.Language.Literals.Edit, Sub(source As ISource) Edit(source), Function(source) TypeOf source Is IDataSource) With {.BindVisibility = True}
		Private _NewCatalogCommand As New DorsaVel.Comando(Common.Language.Literals.NewCatalog, Sub() NewCatalog(), Nothing)

		Shared Sub New()

			OverrideTemplate(GetType(ListViewSources))

			' The dictionary is loaded from the component pack URI once per type. The template
			' stored under SourceDataTemplateKey becomes the default ItemTemplate.
			Dim sourceDataTemplate = New ResourceDictionary() With {
				.Source = New Uri("pack://application:,,,/SydadexEtl;component/View/Themes/SourceTemplate.xaml", UriKind.Absolute)
			}

			ItemTemplatePropertyKey.OverrideMetadata(GetType(ListViewSources), New FrameworkPropertyMetadata(sourceDataTemplate(SourceDataTemplateKey)))

		End Sub

		Public Property Project() As Proyecto
			Get
				Return GetValue(ProjectProperty)
			End Get
			Set(ByVal value As Proyecto)
				SetValue(ProjectProperty, value)
			End Set
		End Property

		Public Overrides ReadOnly Property Caption As String
			Get
				Return Nothing
			End Get
		End Property

		Public Sub New()

			' The same two commands feed both the list-level commands and the popup menu built
			' from them, so the two stay in step.
			Dim listCommands = {NewConnectionCommand, NewCatalogCommand}

			Me.ListViewCommands = listCommands
			Me.ItemCommands = {EditConnectionCommand, DeleteCommand}

			PopupNew = wpf.DXFunctions.CrearPopUpMenu(listCommands)
			PopupNew.Placement = Primitives.PlacementMode.Bottom

		End Sub

		Public Overrides Sub OnApplyTemplate()

			MyBase.OnApplyTemplate()

			' If the template has no PART_BtnNew button, the popup is never attached. Otherwise
			' the button's command is replaced with OpenPopupCommand, and the menu is also
			' registered as its DevExpress context menu below the button.
			Dim button = wpf.ExtensionesDeControl.FindTemplateElement(Of Button)(Me, "PART_BtnNew")
			If button IsNot Nothing Then

				button.Command = OpenPopupCommand
				DevExpress.Xpf.Bars.BarManager.SetDXContextMenuPlacement(button, Primitives.PlacementMode.Bottom)
				DevExpress.Xpf.Bars.BarManager.SetDXContextMenu(button, PopupNew)

			End If

		End Sub

		Public ReadOnly Property NewConnectionCommand As Comando
			Get
				Return _NewConnectionCommand
			End Get
		End Property

		Public ReadOnly Property EditConnectionCommand As Comando
			Get
				Return _EditConnectionCommand
			End Get
		End Property

		Public ReadOnly Property NewCatalogCommand As Comando
			Get
				Return _NewCatalogCommand
			End Get
		End Property

		Private Sub NewConnection()

			' The panel is asked for a named data source with additional functions shown. Only a
			' non-null result is passed to AddItem.
			Dim source = Wpf.Paneles.PanelDataSource.Select(New Wpf.Paneles.PanelDataSourceOptions With {.ShowAdditionalFunctions = True, .IsNamedDataSource = True})
			If source IsNot Nothing Then
				AddItem(source)
			End If

		End Sub

		Private Sub NewCatalog()

			Dim catDef = Wpf.Reports.PanelSeleccionCatalogo.SelectCatalogDefinition()
			If catDef IsNot Nothing Then
				AddItem(catDef)
			End If

		End Sub

		Protected Overrides Function CreateNewItem() As ISource

			Return Nothing

		End Function

		Protected Overrides Function EditItem(ByVal item As ISource) As ISource

			If TypeOf item Is IDataSource Then

				' The current item is passed as DefaultValue, and whatever the panel returns is
				' handed back as the edited result.
				Return Wpf.Paneles.PanelDataSource.Select(New Wpf.Paneles.PanelDataSourceOptions() With {.DefaultValue = item, .ShowAdditionalFunctions = True, .IsNamedDataSource = True})
			End If

			' Catalog definitions and other non-data sources have no editor here, so Nothing is
			' returned.
			Return Nothing

		End Function

		Public Overrides Sub Delete(ByVal item As ISource)

			If item IsNot Nothing Then
				If UserInteraction.Question(String.Format(Common.Language.Literals.AskDeleteParameterBetweenQuotes, item.Name)) Then
					Items.Remove(item)
				End If
			End If

		End Sub

		Private Sub OpenPopup()

			PopupNew.IsOpen = True

		End Sub

	End Class

End Namespace
