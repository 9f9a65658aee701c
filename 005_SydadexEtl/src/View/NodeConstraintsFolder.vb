' Tree nodes for a table's constraints: a folder that turns each constraint into a child node and
' adds a delete-all command, and a child node per constraint with a description panel and a single
' drop command. Both kinds of node carry the same project and data source, and these supply the
' execution handler that runs the drops.
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel
Imports ValmeZo.Language

Namespace View

Class NodeConstraintsFolder
	Inherits NodeDatabaseConstraintsFolder

	Public ReadOnly Property Project As Proyecto
	Private ReadOnly DataSource As IDataSource
	Private ReadOnly DeleteAllCommand As Comando = New Comando(Literals.DeleteAllFemalePlural, AddressOf DeleteAll)

	Public Sub New(tabla As TableInfo, ByVal pyto As Proyecto, ByVal ds As IDataSource)
		MyBase.New(tabla)
		Project = pyto
		DataSource = ds
		' Each child is built from one constraint item supplied by the base folder, and it shares
		' this folder's table, project and data source.
		ConstructorNodos = Function(index) New NodeTableConstraint(index, tabla, pyto, ds)
		' Delete-all is appended after whatever commands the base folder already set, so the
		' inherited entries keep their place.
		Comandos = Comandos.Concat({DeleteAllCommand})
	End Sub

	Private Sub DeleteAll()
		Table.ForgetConstraints()
		' Drops are not interactive here; the folder reloads right after the call, without
		' checking any status.
		Project.ExecutionHandler(DataSource).DropTableConstraints(Table.Identifier, Table.GetConstraints(), True)
		Actualizar()
	End Sub

End Class

Class NodeTableConstraint
	Inherits NodeDatabaseTableConstraint
	Protected ReadOnly Table As TableInfo
	Private ReadOnly Project As Proyecto
	Private ReadOnly DataSource As IDataSource
	Private ReadOnly DescriptionCommand As Comando = New Comando(Literals.Properties, Sub() Paneles.PanelTexto.Show(Literals.Restriction, Constraint.Description))
	Private ReadOnly DropCommand As Comando = New Comando(Literals.Delete, AddressOf DropConstraint) With {.Icono = Recursos.BitmapImage("/Resources/img/32x32/delete2.png")}

	Public Sub New(tableConstraint As TableConstraint, tabla As TableInfo, proj As Proyecto, ds As IDataSource)
		MyBase.New(tableConstraint)
		Table = tabla
		Project = proj
		DataSource = ds
		Comandos = New Comando() {DescriptionCommand, DropCommand}
	End Sub

	Private Sub DropConstraint()
		Dim onDone As Action(Of ExecutionStatus) = Sub(status)
													   ' The parent reloads only on a Correct status, and
													   ' only while this node is still attached to a
													   ' parent.
													   If status = ExecutionStatus.Correct AndAlso NodoPadre IsNot Nothing Then
														   NodoPadre.Actualizar()
													   End If
												   End Sub
		Project.ExecutionHandler(DataSource, onDone).ExecuteInteractive(New DropTableConstraintAction(Table.Identifier, Constraint))
	End Sub

End Class

End Namespace
