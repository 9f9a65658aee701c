' Models one table column, filled either from a metadata row through the ItemInfo base or by
' parsing a script column definition. Index and foreign key lookups read the Table field, so it
' must be set before they, the descriptions that use them, NeedsAlteration or DropSql run.
' NeedsAlteration compares this existing column with a requested one check by check, returning at
' the first difference and leaving foreign key details to ForeignKeyInfo.
Imports Sydadex.Sql
Imports System.Linq.Expressions
Imports Sydadex.Sql.SydadexViews
Imports System.Net.Mail

Public Class ColumnInfo
	Inherits ItemInfo(Of Sql.SydadexViews.Columns)
	Implements ICommonTableColumn

	Public Sub New(row As DataRow)
		MyBase.New(row)
	End Sub

	''' <summary>
	''' A column as a script declares it, before (or without) reading the database: name, type
	''' ("decimal(10,2)" gives DataType decimal, precision 10, scale 2), nullability, key, default,
	''' collation and identity come from the definition.
	''' </summary>
	Public Sub New(column As IColumn, isDeclared As Boolean)
		Me.IsDeclared = isDeclared
		Me.ColumnName = column.Name
		Dim fullType = If(column.ColumnDataType, String.Empty).Trim()
		Me.IsIdentity = fullType.IndexOf("IDENTITY", StringComparison.OrdinalIgnoreCase) >= 0
		' Group 1 is the leading type word, group 2 the first argument in parentheses and group 3
		' an optional second number; for "int IDENTITY(1,1)" no parenthesis follows "int", so
		' DataType is int, no size is set, and IsIdentity is true from the search above.
		Dim typeMatch = Text.RegularExpressions.Regex.Match(fullType, "^\s*([^\s(]+)\s*(?:\(\s*(\w+)\s*(?:,\s*(\d+)\s*)?\))?")
		Me.DataType = If(typeMatch.Success, typeMatch.Groups(1).Value, fullType)
		If typeMatch.Success AndAlso typeMatch.Groups(2).Success Then
			Dim first = typeMatch.Groups(2).Value
			' A second number, or a decimal or numeric type, means precision: "decimal(18)" gives
			' precision 18 and leaves scale 0; otherwise the argument is a length, so
			' "nvarchar(50)" gives MaxLength 50, and a word other than max makes CInt throw.
			If typeMatch.Groups(3).Success OrElse {"decimal", "numeric"}.Contains(Me.DataType.ToLowerInvariant()) Then
				Me.NumericPrecision = CInt(first)
				If typeMatch.Groups(3).Success Then Me.NumericScale = CInt(typeMatch.Groups(3).Value)
			Else
				' (MAX) is stored as -1, as the metadata views do.
				Me.MaxLength = If(first.Equals("max", StringComparison.OrdinalIgnoreCase), -1, CInt(first))
			End If
		End If
		Me.IsPk = column.IsPK
		' A key column is never nullable here, even when its definition does not say NOT NULL.
		Me.IsNullable = Not column.IsNotNull AndAlso Not column.IsPK
		Me.ColumnDefault = column.DefaultValue
		Me.CollationName = column.CollationName
	End Sub

	''' <summary>
	''' True for a column built from a script definition, False for one read from the database.
	''' </summary>
	Public ReadOnly Property IsDeclared As Boolean

	Private Property ITableColumn_Name As String Implements ICommonTableColumn.Name
		Get
			Return ColumnName
		End Get
		Set(value As String)
			ColumnName = value
		End Set
	End Property

	Private Property ITableColumn_Table As ITable Implements ICommonTableColumn.Table

	Public Property Guid As String Implements ICommonTableColumn.Guid

	Public Function FullSqlType() As String
		Return DataType.FullSqlType(MaxLength, NumericPrecision, NumericScale)
	End Function

	Public Property DatabaseName As String
	Public Property SchemaName As String
	Public Property TableName As String
	Public Property ColumnName As String
	Public Property IsPk As Boolean Implements ICommonTableColumn.IsPk
	Public Property Position As Integer
	Public Property ColumnDefault As Object
	Public Property DefaultConstraintName As String
	Public Property IsNullable As Boolean Implements ICommonTableColumn.IsNullable
	Public Property DataType As String Implements ICommonTableColumn.DataType
	Public Property MaxLength As Integer
	Public Property NumericPrecision As Integer
	Public Property IsIdentity As Boolean Implements ICommonTableColumn.IsIdentity
	Public Property DatetimePrecision As Integer
	Public Property CollationName As String
	Public Property NumericScale As Integer
	Public Table As TableInfo

	''' <summary>
	''' Only an index over exactly this one column counts; composite indexes are ignored, and
	''' Nothing means none was found.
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

		' A column with no single-column index returns False here and from IsNonUnique.
		Return IsIndex() AndAlso Index.IsUnique = "UNIQUE"

	End Function

	Public Function IsNonUnique() As Boolean

		Return IsIndex() AndAlso Index.IsUnique = "NONUNIQUE"

	End Function

	''' <summary>
	''' Unlike ForeignKey, this includes keys spanning several columns, as long as one of their
	''' column names matches.
	''' </summary>
	Public Function AllForeignKeys() As IEnumerable(Of ForeignKey)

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

		' The DEFAULT part depends on DefaultConstraintName, not ColumnDefault, so a column built
		' from a script, which sets only ColumnDefault, gets no DEFAULT text.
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

		Dim tbname = table.Identifier
		' Only the index carrying the default name derived from this column is compared; an index
		' under any other name is treated as absent.
		Dim existingIX = table.FindIndex(tbname.DefaultIndexName(Me.ColumnName))

		' Plain string comparison: the declared type text must equal the text FullSqlType
		' rebuilds.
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
			Return goalColumn.IsFK

		Else
			Return ForeignKeyInfo().NeedsAlteration(table, goalColumn)

		End If

	End Function

	Function DropSql() As String

		Return ExtensionesDeIForeignKey.DropColumnSql(Table.Identifier, ColumnName)

	End Function

End Class
