Imports ValmeZo
Imports Sydadex.Sql
Imports Sydadex.Sql.CreateTableType
<TipoCreate(InstructionType.CreateTable)>
Public Class TableStatementInfo
	Inherits TableOrViewStatementInfo
	Implements ITableModel


	''' <summary>
	''' Any statement that is not an ICreateTable counts as autocreated. Only an ICreateTable can be
	''' a fact table.
	''' </summary>
	Public ReadOnly Property IsAutocreatedTable As Boolean
		Get
			Return TryCast(Me.Instruccion, ICreateTable) Is Nothing
		End Get
	End Property

	Sub New(ByVal [file] As SydadexFile, ByVal i As IStatement)
		MyBase.New([file], i)
  End Sub

	Public Overrides ReadOnly Property Icon As Images16
		Get
			' Checked first so the cast to ICreateTable below only runs on real create statements.
			If IsAutocreatedTable Then
				Return Images16.table_16x16
			ElseIf CType(Instruccion, ICreateTable).IsFactTable Then
				Return Images16.DataTable_Yellow_16x16
			Else
				Return Images16.table_16x16
			End If
		End Get
	End Property

	ReadOnly Property Identifier As IIdentifier Implements ITableModel.Identifier
		Get
			Return Me.MainIdentifier
		End Get
	End Property
	Public Overrides Function GetInstructionType() As String
		If IsAutocreatedTable Then
			Return Language.Literals.Table
		ElseIf CType(Instruccion, ICreateTable).IsFactTable Then
			Return Language.Literals.FactTable
		Else
			Return Language.Literals.Table
		End If
	End Function

	''' <summary>
	''' Identity schema column first, then the declared columns, all tied to one TableInfo; a
	''' CREATE TABLE gives the columns it declares.
	''' </summary>
	ReadOnly Iterator Property Columns As IEnumerable(Of ICommonTableColumn) Implements ITableModel.Columns
		Get
			If TypeOf Me.Instruccion Is IEtlStatement Then
				Dim instr = TryCast(Me.Instruccion, IEtlStatement)
				Dim table = New Common.TableInfo(Me.MainIdentifier)

				Dim schemaColum = instr.IdentitySchemaColumn

				If schemaColum IsNot Nothing Then
					Yield New ColumnInfo(schemaColum, True) With {
						.Table = table
						}
				End If

				For Each col In instr.Columns
					Yield New ColumnInfo(col, True) With {
						.Table = table
						}
				Next
			ElseIf TypeOf Me.Instruccion Is ICreateTable Then
				Dim table = New Common.TableInfo(Me.MainIdentifier)
				For Each col In CType(Me.Instruccion, ICreateTable).Columns
					Yield New ColumnInfo(col, True) With {.Table = table}
				Next
			End If
		End Get
	End Property

	''' <summary>
	''' One join for each column (of the load, or of the CREATE TABLE) whose foreign key names a
	''' referenced table, and one for each ALTER TABLE ... ADD ... FOREIGN KEY of the project on
	''' this table. Other columns are skipped.
	''' </summary>
	ReadOnly Iterator Property Joins As IEnumerable(Of IJoinModel) Implements ITableModel.Joins
		Get
			If TypeOf Me.Instruccion Is IEtlStatement OrElse TypeOf Me.Instruccion Is ICreateTable Then
				Dim etl = TryCast(Me.Instruccion, IEtlStatement)
				For Each col In If(etl?.Columns, CType(Me.Instruccion, ICreateTable).Columns)
					Dim fk = col.ForeignKey
					Dim refTable = fk?.ReferencedTable
					If refTable IsNot Nothing Then
						Yield New JoinModel() With {
							.ParentName = refTable.FullName,
							.UsingColumnsTable = fk.ReferencedColumns
						}
					End If
				Next
			End If
			For Each alter In Project.SydadexFiles.SelectMany(Function(f) f.Instrucciones).Where(Function(i) i.Type = InstructionType.Tables_Fks AndAlso
						i.MainIdentifier.EsIgualA(Name))
				For Each refTable In CType(alter, IStatement).Identifiers.Skip(1)
					Yield New JoinModel() With {.ParentName = refTable.FullName}
				Next
			Next
		End Get
	End Property

End Class
