' Shows a diagram of a table in a modal panel. The Show overloads chain into each other. The first
' asks an execution handler for the table's info and gets the database info. The second wraps the
' table in an ETL diagram node. The third opens the panel on that node.
Imports ValmeZo
Imports ValmeZo.Language
Imports DorsaVel
Imports DorsaVel.Paneles

Namespace View

Partial Public Class PanelTableDiagram
	Inherits PanelBase

	Public Property RootNode As DiagramNodeTableModel

	Public Sub New(node As DiagramNodeTableModel)
		MyBase.New(Literals.Diagram)

		InitializeComponent()
		Me.RootNode = node
		Me.StartSize = New System.Windows.Size(935, 580)
		AcceptIconVisible = False
		MostrarBtnCancelar = False
		' The panel's data context is a Clon wrapper around the panel itself rather than the panel
		' directly.
		DataContext = New Wpf.Clon(Me)
	End Sub


	Public Shared Sub Show(table As TableStatementInfo, executionOptions As ProjectExecutionOptions)
		Dim executor = executionOptions.CreateExecutionHandler
		Dim tableInfo = executor.TryGetTableInfo(table)
		' When no table info can be found, the method returns without showing anything.
		If tableInfo Is Nothing Then Return
		Dim dbInfo = executor.GetDbInfo
		Show(table, dbInfo, tableInfo, executionOptions)
	End Sub

	Public Shared Sub Show(table As TableStatementInfo, dbInfo As DbInfo, tableInfo As TableInfo, executionOptions As ProjectExecutionOptions)
		' Every caller of this overload gets a DiagramNodeTableModelEtl built from the table,
		' the database of the table's source (its data model) and execution options.
		Dim nodo As DiagramNodeTableModel = New DiagramNodeTableModelEtl(table, New DatabaseInfo(tableInfo.DataSource), tableInfo, executionOptions)
		Show(nodo, executionOptions.Project)
	End Sub

	Public Shared Sub Show(node As DiagramNodeTableModel, p As Proyecto)
		Call New PanelTableDiagram(node).ShowDialog()
	End Sub

End Class
End Namespace
