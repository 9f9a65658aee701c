' Tree nodes for a table's indexes: a folder that builds one child per index and adds a delete-all
' command, and a child node per index with description and drop commands.
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel
Imports ValmeZo.Language

Namespace View

Class NodeIndexesFolder
	Inherits NodeDatabaseIndexesFolder

	Public ReadOnly Property Project As Proyecto
	Private ReadOnly DataSource As IDataSource
	Private ReadOnly DeleteAllCommand As Comando = New Comando(Literals.DeleteAllMalePlural, AddressOf DeleteAll)

	Public Sub New(tabla As TableInfo, ByVal pyto As Proyecto, ByVal ds As IDataSource)
		MyBase.New(tabla)
		Project = pyto
		DataSource = ds
		' Every child gets the same table, project and data source as the folder, so its drop runs
		' against that source.
		ConstructorNodos = Function(index) New NodeTableIndex(index, tabla, pyto, ds)
		Comandos = Comandos.Concat({DeleteAllCommand})
	End Sub

	Private Sub DeleteAll()
		' The table's whole index list goes to one drop call, and the folder reloads immediately
		' afterwards with no status check, unlike the single-index drop.
		Project.ExecutionHandler(DataSource).DropTableIndexes(Table.Identifier, Table.GetIndexes(), True)
		Actualizar()
	End Sub

End Class

''' <summary>
''' Shares its name with DorsaVel.NodeTableIndex, so the base class has to be written fully
''' qualified.
''' </summary>
Class NodeTableIndex
	Inherits DorsaVel.NodeTableIndex
	Private ReadOnly Table As TableInfo
	Private ReadOnly Project As Proyecto
	Private ReadOnly DataSource As IDataSource
	Private ReadOnly DropCommand As Comando = New Comando(Literals.Delete, AddressOf DropIndex) With {.Icono = Recursos.BitmapImage("/Resources/img/32x32/delete2.png")}

	Public Sub New(tableIndex As TableIndex, tabla As TableInfo, proj As Proyecto, ds As IDataSource)
		MyBase.New(tableIndex)
		Table = tabla
		Project = proj
		DataSource = ds
		' DescriptionCommand is inherited from the base index node; only the drop command is
		' defined here.
		Comandos = New Comando() {DescriptionCommand, DropCommand}
	End Sub

	Private Sub DropIndex()
		Dim onDone As Action(Of ExecutionStatus) = Sub(status)
													   If status = ExecutionStatus.Correct AndAlso NodoPadre IsNot Nothing Then
														   NodoPadre.Actualizar()
													   End If
												   End Sub
		' The index builds its own drop action from the table's full name; the parent reloads only
		' when execution reports Correct.
		Project.ExecutionHandler(DataSource, onDone).ExecuteInteractive(Index.DropAction(Table.FullTableName))
	End Sub

End Class

End Namespace
