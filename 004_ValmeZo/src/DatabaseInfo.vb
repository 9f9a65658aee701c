' Gives lazy, cached access to a database's metadata: each list is fetched from the data source on
' first use and the same list is returned afterwards, with no way to refresh it. Each schema and
' table gets Load(Me) once, right after its list is fetched.
Imports Sydadex.Sql
Imports System.Data.SqlClient

Partial Public Class DatabaseInfo

	Private ReadOnly DataSource As IDataSource

	Sub New(ds As IDataSource)
		Me.DataSource = ds
	End Sub

	Private _Schemas As List(Of SchemaInfo)
	Public ReadOnly Property Schemas() As List(Of SchemaInfo)
		Get
			If _Schemas Is Nothing Then
				_Schemas = DataSource.GetSchemasInfo
				For Each sc In _Schemas
					sc.Load(Me)
				Next
			End If
			Return _Schemas
		End Get
	End Property

	Private _AllTables As List(Of TableInfo)

	Function AllTables() As List(Of TableInfo)
		If _AllTables Is Nothing Then
			_AllTables = DataSource.GetTablesInfo()
			For Each t In _AllTables
				t.Load(Me)
			Next
		End If
		Return _AllTables
	End Function

	Private _AllRoutines As List(Of RoutineInfo)

	''' <summary>
	''' Unlike schemas and tables, routines, indexes, columns, foreign keys and constraints are
	''' returned as fetched, with no Load call.
	''' </summary>
	Function AllRoutines() As List(Of RoutineInfo)
		If _AllRoutines Is Nothing Then
			_AllRoutines = DataSource.GetRoutinesInfo(Nothing)
		End If
		Return _AllRoutines
	End Function

	Private _AllIndexes As List(Of IndexInfo)

	Function AllIndexes() As List(Of IndexInfo)
		If _AllIndexes Is Nothing Then
			_AllIndexes = DataSource.GetIndexesInfo(Nothing)
		End If
		Return _AllIndexes
	End Function

	Private _AllColumns As List(Of ColumnInfo)

	Function AllColumns() As List(Of ColumnInfo)
		If _AllColumns Is Nothing Then
			_AllColumns = DataSource.GetColumnsInfo(Nothing)
		End If
		Return _AllColumns
	End Function

	Private _AllForeignKeys As List(Of ForeignKeyInfo)

	Function AllForeignKeys() As List(Of ForeignKeyInfo)
		If _AllForeignKeys Is Nothing Then
			_AllForeignKeys = DataSource.GetForeignKeysInfo(Nothing)
		End If
		Return _AllForeignKeys
	End Function

	Private _AllConstraints As List(Of ConstraintInfo)

	Function AllConstraints() As List(Of ConstraintInfo)
		If _AllConstraints Is Nothing Then
			_AllConstraints = DataSource.GetConstraintsInfo(Nothing)
		End If
		Return _AllConstraints
	End Function

	Public Function FindTable(id As IIdentifier) As TableInfo
		' The first call loads all tables; returns the first table whose identifier is equivalent
		' to id, or Nothing.
		Return AllTables().Where(Function(t) t.Identifier.IsTableNameEquivalent(id)).FirstOrDefault
	End Function

End Class
