' Dialog showing where a table or view is used in catalogs. Selecting a column in the table tree
' rebuilds the catalogs tree for that column. Any other selection rebuilds it for the whole table.
' The update command makes the project forget its catalogs and refreshes the table tree.
Imports ValmeZo
Imports DorsaVel.Controls
Imports DorsaVel.Paneles

Namespace View
Partial Public Class PanelTableReferencesInCatalogs
	Inherits PanelBase

	Public ReadOnly Property Table As TableOrViewStatementInfo
	Public Property SelectedColumn As ColumnInfo

	Public Sub New(t As TableOrViewStatementInfo)
		MyBase.New(Common.Language.Literals.UsesInCatalogs)

		_Table = t
		InitializeComponent()
		DataContext = New Wpf.Clon(Me)
		StartSize = New System.Windows.Size(900, 620)
		AcceptIconVisible = False
		MostrarBtnCancelar = False
	End Sub

	Public ReadOnly Property UpdateCatalogsCommand As New Wpf.Comando(AddressOf UpdateCatalogs)

	Private Sub UpdateCatalogs()
		Table.Project.ForgetCatalogs
		' When the table tree has no root node yet, nothing is refreshed.
		treeViewTable.NodoPadre?.Actualizar
	End Sub

	Public Shared Shadows Sub Show(t As TableOrViewStatementInfo)
		VentanaBase.MostrarVentana(New PanelTableReferencesInCatalogs(t))
	End Sub

	Private Sub TreeViewExtendido_SelectedItemChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Object))
		If TypeOf e.NewValue Is NodeTableColumn Then
			SelectedColumn = DirectCast(e.NewValue, NodeTableColumn).Column
		Else
			SelectedColumn = Nothing
		End If
		' The catalogs tree lists the items that use the selected column, or the whole table.
		treeViewCatalogs.NodoPadre = New NodeCatalogsUsingTable(Table, SelectedColumn)
		' SelectedColumn is a plain auto property that raises no event, so the change is announced
		' through the Clon data context for the bindings to see.
		DirectCast(DataContext, Wpf.Clon).NotifyPropertyChanged("SelectedColumn")
	End Sub

End Class
End Namespace
