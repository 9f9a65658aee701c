' Dialog for editing a SQL table model against a data source within a project. It holds the target
' table name, query text, columns and joins as model properties. EditSydadexSql replaces the query
' when the editor dialog is accepted. UpdateColumns rebuilds the columns from the current query
' and joins, then rebuilds the columns tree node. Saving is refused until a target table name is
' given. The shared Show builds the panel and returns the result of showing it as a dialog.
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
Imports DorsaVel
Imports DorsaVel.Controls
Imports DorsaVel.Paneles
Imports System.ComponentModel

Namespace View
Partial Public Class PanelSqlTableModel
	Inherits PanelBase


	Public Overloads Property SelectedView As PanelSqlTableModelViews

	<ModelProperty>
	Public Overloads Property TargetTableName() As String

	<ModelProperty>
	Public Overloads Property SydadexSql() As String

	<ModelProperty>
	Public Overloads Property Columns() As IEnumerable(Of ICommonTableColumn)

	<ModelProperty>
	Public Overloads Property Joins() As IEnumerable(Of JoinModel)


	Public Property TableColumnsNode As Nodo

	Public ReadOnly Property DataSource As IDataSource

	Private ReadOnly Property Project As Proyecto

	Public Sub New(sqlTable As SqlTableModel, ds As IDataSource, p As Proyecto)
		MyBase.New(Literals.DataModelTable)

		InitializeComponent()

		Project = p

		_DataSource = ds
		' The columns tree node is built only when the model already has query text; otherwise it
		' stays Nothing until UpdateColumns runs.
		If sqlTable.SydadexSql.IsNotNullOrEmpty Then
			TableColumnsNode = New NodeTableModelWithColumnsAndJoins(sqlTable, Project)
		End If
		StartSize = New System.Windows.Size(MinWidth, MinHeight)
		AcceptIconVisible = False
		EstablecerViewModel(sqlTable, False)
	End Sub

	Public ReadOnly Property EditSydadexSqlCommand As New Comando(AddressOf EditSydadexSql)

	Public ReadOnly Property UpdateColumnsCommand As New Comando(AddressOf UpdateColumns)

	Private Sub UpdateColumns()
		' A temporary model carries the current edited query, the target name (Nothing becomes
		' empty) and the joins, so source columns come from the edited values rather than the
		' model passed in.
		Dim sqlTable As New SqlTableModel With {
			.SydadexSql = SydadexSql,
			.TargetTableName = TargetTableName.EmptyIfNull,
			.Joins = Joins
		}
		Columns = sqlTable.SourceColumns(DataSource.EngineContext, DataSource)
		' The temporary model needs the freshly read columns before the tree node is built from
		' it.
		sqlTable.Columns = Me.Columns
		TableColumnsNode = New NodeTableModelWithColumnsAndJoins(sqlTable, Project)
	End Sub

	Private Sub EditSydadexSql()
		Dim options As New PanelEditorSydadexSqlOptions With {
			.SydadexSql = SydadexSql,
			.ValidateCodeType = PanelEditorSydadexSqlCodeTypes.Process
		}
		Dim res = PanelEditorSydadexSQL.Show(options, DataSource.EngineContext)
		' A cancelled edit leaves the current query unchanged.
		If res.IsAccepted Then
			SydadexSql = res.Value
		End If
	End Sub

	Public Overrides Function GuardarCambios() As Boolean
		' A missing or empty target name shows a message and returns False without calling the
		' base save.
		If TargetTableName.IsNullOrEmpty Then
			UserInteraction.Box(Literals.TheTargetTableNameMustBeSpecified)
			Return False
		End If
		Return MyBase.GuardarCambios()
	End Function

	Public Shared Shadows Function Show(sqlTable As SqlTableModel, ds As IDataSource, p As Proyecto) As Boolean
		Return New PanelSqlTableModel(sqlTable, ds, p).ShowDialog
	End Function

End Class

End Namespace
