' Holds the settings of a top-N filter and renders them as a SQL fragment: TOP with the limit,
' optionally PERCENT, then an OVER clause built from the partition and ordering columns.
' ReplaceColumnName renames a column in both lists.
Imports Crono.Sql

<SDL("TOP FILTER"), DontSerializeDefaultValue>
Public Class TopFilter

	<DontSerializeEmpty>
	Public Property Name As String
	Public Property IsEnabled As Boolean
	Public Property Limit As Integer
	Public Property IsPercent As Boolean
	<DontSerializeEmpty>
	Public Property OrderBy As IEnumerable(Of IColumnOrder)
	<DontSerializeEmpty>
	Public Property GroupBy As IEnumerable(Of String)

	Public Sub ReplaceColumnName(oldName As String, newName As String)
		If GroupBy.IsNotNullOrEmpty Then
			GroupBy = (From colName As String In GroupBy Select If(colName = oldName, newName, colName)).ToList
		End If
		If OrderBy.IsNotNullOrEmpty Then
			For Each mode In OrderBy
				' Order entries are changed in place, while GroupBy is replaced by a new list.
				If mode.ColumnName = oldName Then mode.ColumnName = newName
			Next
		End If
	End Sub


	Public Function SydadexSql() As String
		If IsEnabled = False Then Return String.Empty
		Dim p As New List(Of String)
		p.Add($"TOP {Limit}".NoTranslate)
		If IsPercent Then p.Add("PERCENT".NoTranslate)

		Dim overParts As New List(Of String)
		If GroupBy.IsNotNullOrEmpty Then
			Dim grouplist = (From colName As String In GroupBy.EmptyIfNull Select colName.EncorchetaSiToca).ToList
			overParts.Add($"PARTITION BY {grouplist.JoinComma}".NoTranslate)
		End If
		If OrderBy.IsNotNullOrEmpty Then
			Dim orderBylist = (From colMode As IColumnOrder In OrderBy.EmptyIfNull Select OrderByClause(colMode.ColumnName, colMode.OrderMode)).ToList
			overParts.Add($"ORDER BY {orderBylist.JoinComma}".NoTranslate)
		End If

		' With no GroupBy or OrderBy items, the OVER part is left out entirely.
		If overParts.IsNotEmpty Then
			p.Add($"OVER ({overParts.JoinSpace})".NoTranslate)
		End If
		' For example, Limit 10, IsPercent, GroupBy {A} and OrderBy B descending give TOP 10
		' PERCENT OVER (PARTITION BY A ORDER BY B DESC), with names passed through
		' EncorchetaSiToca.
		Return p.JoinSpace
	End Function

	Public Function IsAnyPropertyAssigned() As Boolean
		' True even while disabled, since any single set value counts.
		Return IsEnabled OrElse IsPercent OrElse Limit > 0 OrElse GroupBy.IsNotNullOrEmpty OrElse OrderBy.IsNotNullOrEmpty
	End Function

	Public Shared Function OrderByClause(colName As String, mode As OrderMode) As String
		If mode = OrderMode.Desc Then
			Return $"{colName.EncorchetaSiToca} DESC".NoTranslate
		Else
			Return colName.EncorchetaSiToca
		End If
	End Function
End Class
