' Lists project catalog view models, each showing its icon and Localizator text, with per-item
' commands for showing a deserialization error and for deleting. New items come from a catalog
' selection dialog. Editing always returns Nothing. Deletion removes an item only after the user
' confirms.
Namespace View

	Public Class ListViewCatalogsLocations
		Inherits DorsaVel.Controls.ListViewBase(Of ProjectCatalogViewModel)

		Private _ShowErrorCommand As Comando

		Shared Sub New()

			OverrideTemplate(GetType(ListViewCatalogsLocations))

			' The item template is built in code and set once for the type through metadata: each
			' row shows the item's Icon at size 16 beside its Localizator text.
			Dim fe As New FrameworkElementFactory(GetType(DorsaVel.Controls.ImagenConTexto))
			fe.SetValue(DorsaVel.Controls.ImagenConTexto.ImageSourceProperty, New Binding("Icon"))
			fe.SetValue(DorsaVel.Controls.ImagenConTexto.ImageSizeProperty, 16.0)
			fe.SetValue(DorsaVel.Controls.ImagenConTexto.TextProperty, New Binding("Localizator"))

			Dim dt As DataTemplate = New DataTemplate()
			dt.VisualTree = fe
			ItemTemplatePropertyKey.OverrideMetadata(GetType(ListViewCatalogsLocations), New FrameworkPropertyMetadata(dt))

		End Sub

		Public Overrides ReadOnly Property Caption As String
			Get
				Return Nothing
			End Get
		End Property

		Public Overrides ReadOnly Property ButtonNewCaption As String
			Get
				Return Common.Language.Literals.NewCatalog
			End Get
		End Property

		Public Sub New()
			' The show-error command's check passes only for items carrying a
			' DeserializationException, and the null-conditional keeps that check from failing
			' when no item is passed. Running it opens a text panel with the exception's full
			' message.
			Me._ShowErrorCommand = New Comando(Common.Language.Literals.ShowError, Sub(vm As ProjectCatalogViewModel) Wpf.Paneles.PanelTexto.Show(vm.DeserializationException.FullMessage, True), Function(vm As ProjectCatalogViewModel) vm?.DeserializationException IsNot Nothing) With {.BindVisibility = True}
			' The row offers show-error before delete; DeleteCommand comes from the base class and
			' ends in the Delete override below.
			Me.ItemCommands = {Me.ShowErrorCommand, Me.DeleteCommand}
		End Sub

		Public ReadOnly Property ShowErrorCommand As Comando
			Get
				Return Me._ShowErrorCommand
			End Get
		End Property

		Protected Overrides Function CreateNewItem() As ProjectCatalogViewModel

			Dim pan = New DorsaVel.Reports.PanelSeleccionCatalogo()
			' When the selection dialog is not confirmed the method falls through and yields
			' Nothing. Otherwise the new item pairs the chosen location with the chosen catalog.
			If pan.ShowDialog Then

				Return New ProjectCatalogViewModel(pan.SelectedCatalogLocation, pan.Catalog)

			End If

			Return Nothing

		End Function

		Protected Overrides Function EditItem(ByVal item As ProjectCatalogViewModel) As ProjectCatalogViewModel

			Return Nothing

		End Function

		Public Overloads Overrides Sub Delete(ByVal vm As ProjectCatalogViewModel)

			If vm IsNot Nothing AndAlso UserInteraction.Question(String.Format(Common.Language.Literals.AskDeleteParameterBetweenQuotes, vm.Localizator)) Then
				Items.Remove(vm)
			End If

		End Sub

	End Class

End Namespace
