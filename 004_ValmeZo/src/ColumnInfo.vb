Imports Sydadex.Sql
Imports System.Linq.Expressions
Imports Sydadex.Sql.SydadexViews
Imports System.Net.Mail

''' <summary>
''' Table is a public field and starts as Nothing; it must be set before any index, key or drop
''' member is called, or those calls throw.
''' </summary>
Public Class ColumnInfo
	Inherits ItemInfo(Of Sql.SydadexViews.Columns)

	Public Sub New(row As DataRow)
		MyBase.New(row)
	End Sub

	Public Function FullSqlType() As String
		Return DataType.FullSqlType(MaxLength, NumericPrecision, NumericScale)
	End Function

	Public Property DatabaseName As String
	Public Property SchemaName As String
	Public Property TableName As String
	Public Property ColumnName As String
	Public Property IsPk As Boolean
	Public Property Position As Integer
	Public Property ColumnDefault As Object
	Public Property DefaultConstraintName As String
	Public Property IsNullable As Boolean
	Public Property DataType As String
	Public Property MaxLength As Integer
	Public Property NumericPrecision As Integer
	Public Property IsIdentity As Boolean
	Public Property DatetimePrecision As Integer
	Public Property CollationName As String
	Public Property NumericScale As Integer
	Public Table As TableInfo

	''' <summary>
	''' Matches only single-column indexes on this column; a column that is only part of a composite
	''' index gets Nothing here.
	''' </summary>
	Public Function Index() As IndexInfo

		Return Table.Indexes.
			Where(Function(ix) ix.ColumnsCount = 1 AndAlso ix.ColumnName = ColumnName).
			FirstOrDefault

	End Function

	Public Function IsIndex() As Boolean

		Return Index() IsNot Nothing

	End Function

	Public Function IsUnique() As Boolean

		' The strings must be exactly "UNIQUE" or "NONUNIQUE"; any other value makes both IsUnique
		' and IsNonUnique return False.
		Return IsIndex() AndAlso Index.IsUnique = "UNIQUE"

	End Function

	Public Function IsNonUnique() As Boolean

		Return IsIndex() AndAlso Index.IsUnique = "NONUNIQUE"

	End Function

	Public Function AllForeignKeys() As IEnumerable(Of ForeignKey)

		' Matches any key that includes this column and ignores case, unlike ForeignKey below,
		' which needs a single-column key and uses plain =.
		Return Table.GetForeignKeys.Where(Function(ix) ix.ColumnNames.ContainsInsensitive(ColumnName)).ToList

	End Function

	Public Function ForeignKey() As ForeignKey

		Return Table.GetForeignKeys.Where(Function(ix) ix.ColumnNames.Count = 1 AndAlso ix.ColumnNames.Single = ColumnName).FirstOrDefault

	End Function

	Public Function ForeignKeyInfo() As ForeignKeyInfo

		Return Table.ForeignKeys.Where(Function(ix) ix.Columns.Count = 1 AndAlso ix.Columns.Single.ColumnName = ColumnName).FirstOrDefault

	End Function

	Public Function IsFK() As Boolean

		Return ForeignKey() IsNot Nothing

	End Function

	Public Function NullNotNull() As String

		Return If(IsNullable, "NULL", "NOT NULL")

	End Function

	Public Function Descripcion() As String

		Dim l As New List(Of String)

		If IsPk Then
			l.Add("PK")
		End If

		l.Add(DataType)
		l.Add(NullNotNull())

		Return $"{ColumnName} ({l.JoinComma})"

	End Function

	Public Function LongDescription() As String

		Dim l As New List(Of String)

		l.Add(NameWithDataType)

		If IsIndex() Then
			l.Add(Index.SqlDescription)
		End If

		If IsFK() Then
			l.Add(ForeignKey.SqlDescription)
		End If

		Return l.JoinLines

	End Function

	Function NameWithDataType() As String

		Dim l As New List(Of String)
		l.Add(ColumnName)
		l.Add(FullSqlType)

		If IsIdentity Then
			l.Add("IDENTITY")
		End If

		l.Add(NullNotNull)

		' DEFAULT is printed only when a default constraint exists; a Nothing ColumnDefault prints
		' as "DEFAULT " with no value.
		If DefaultConstraintName.NotIsNullOrEmpty Then
			l.Add($"DEFAULT {ColumnDefault?.ToString}".NoTranslate)
		End If

		Return l.Join(" ")

	End Function

	''' <summary>
	''' Indica si la tabla existente debe ser alterada en su estructura para ser igual a la solicitada como parametro.
	''' </summary>
	''' <param name="table">Tabla existente.</param>
	''' <param name="goalColumn">Columna solicitada.</param>
	Friend Function NeedsAlteration(table As TableInfo, goalColumn As IColumn) As Boolean

		' Checks run in order and the first difference returns True; the foreign key is compared
		' last.
		Dim tbname = table.Identifier
		' The index compared is the one with this column's default index name, not the one
		' returned by Index().
		Dim existingIX = table.FindIndex(tbname.DefaultIndexName(Me.ColumnName))

		If goalColumn.ColumnDataType <> Me.FullSqlType Then
			Return True

		ElseIf goalColumn.NullNotNull <> Me.NullNotNull Then
			Return True

		ElseIf goalColumn.UniqueIndexType.EmptyIfNull <> (existingIX?.UniqueIndexType).EmptyIfNull Then
			Return True

		ElseIf goalColumn.DefaultValue IsNot Nothing AndAlso DefaultConstraintName Is Nothing Then
			Return True

		ElseIf goalColumn.DefaultValue Is Nothing AndAlso DefaultConstraintName IsNot Nothing Then
			Return True

		ElseIf ForeignKeyInfo() Is Nothing Then
			' With no single-column foreign key, a change is needed only if the goal column asks
			' for one.
			Return goalColumn.IsFK

		Else
			Return ForeignKeyInfo().NeedsAlteration(table, goalColumn)

		End If

	End Function

	Function DropSql() As String

		Return ExtensionesDeIForeignKey.DropColumnSql(Table.Identifier, ColumnName)

	End Function

End Class
