' Wraps constraint metadata rows; each constraint takes its own column rows from a shared list and
' can produce SQL to drop itself or test whether it matches a declared business key.
Imports System.Data.SqlClient
Imports System.Linq.Expressions
Imports Sydadex.Sql
Imports Sydadex.Sql.SydadexViews

Public Class ConstraintColumnsInfo
	Inherits ItemInfo(Of Sql.SydadexViews.ConstraintsColumns)

	Public Sub New(row As DataRow)
		MyBase.New(row)

	End Sub

	Public Property DatabaseName As String
	Public Property SchemaName As String
	Public Property ConstraintName As String
	Public Property TableSchemaName As String
	Public Property TableName As String
	Public Property ColumnName As String
	Public Property Position As Integer

End Class

Public Class ConstraintInfo
	Inherits ItemInfo(Of Sql.SydadexViews.Constraints)

	Sub New(row As DataRow, columns As IEnumerable(Of ConstraintColumnsInfo))

		MyBase.New(row)

		' Column rows are kept only when constraint name, schema and table all match, so a
		' same-named constraint on another table contributes none, and they are ordered by
		' Position to keep key column order.
		Me.Columns =
			columns.
			Where(Function(c) c.ConstraintName = Me.ConstraintName And c.SchemaName = Me.SchemaName And c.TableName = Me.TableName).
			OrderBy(Function(c) c.Position).
			ToList

	End Sub

	Public Property DatabaseName As String
	Public Property SchemaName As String
	Public Property ConstraintName As String
	Public Property TableSchemaName As String
	Public Property TableName As String
	Public Property ConstraintType As String
	Public Property IsDeferrable As String
	Public Property InitiallyDeferred As String
	Public Property ColumnCount As Integer
	Public Property ColumnName As String
	Public Property Columns As List(Of ConstraintColumnsInfo)

	Function TableIdentifier() As IIdentifier

		Return $"[{Me.SchemaName}].[{Me.TableName}]".ToIdentifier

	End Function

	Function DropConstraintSql() As String

		Return $"ALTER TABLE {TableIdentifier.FullName} DROP CONSTRAINT [{ConstraintName}]"

	End Function

	''' <summary>
	''' Indica si la Primary Key existente en base de datos coincide con la especificada por CronosSQL para la misma tabla.
	''' </summary>
	Friend Function IsBkEqual(table As TableInfo, bks As IEnumerable(Of IColumn)) As Boolean

		' The key definition built from the declared columns must match the one built from this
		' constraint; then every declared column must exist in the table and need no alteration.
		' With no declared columns the loop passes and only the text comparison decides.
		If TableIdentifier.BusinessKeyDefinition(bks) <> TableIdentifier.BusinessKeyDefinition(Me) Then
			Return False
		End If

		For Each bk In bks

			Dim oldBKcol = table.FindColumn(bk.Name)
			If oldBKcol Is Nothing OrElse oldBKcol.NeedsAlteration(table, bk) Then
				Return False
			End If

		Next

		Return True

	End Function

End Class
