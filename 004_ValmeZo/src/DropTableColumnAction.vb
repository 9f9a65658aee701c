' Drops one column after the constraints that tie it: first its default constraint, then its
' foreign keys, and finally the column itself, all through child actions.
Imports Sydadex.Sql
Public Class DropTableColumnAction
	Inherits EngineAction
	ReadOnly ColumnInfo As ColumnInfo
	Public Property Connection As IDataSource

	Public Sub New(columnInfo As ColumnInfo)
		Me.ColumnInfo=columnInfo
	End Sub

	Public Function DropSentence As String
		Return Me.ColumnInfo.DropSql
	End Function

	Public Overrides Sub Invoke(engine As EngineContext)
		Execute(Me.SubActions, engine)
	End Sub

	Public Overrides Function toString() As String
		Return DropSentence()
	End Function

	Protected Overrides Iterator Function CreateActions As IEnumerable(Of EngineAction)
		' A default constraint must be removed before its column can be dropped.
		If ColumnInfo.DefaultConstraintName.IsNotNullOrEmpty Then
			Yield New DropTableConstraintAction(ColumnInfo.Table.Identifier, ColumnInfo.DefaultConstraintName)
		End If
		' Each foreign key on the column is dropped on the table the key belongs to.
		For Each fk In Me.ColumnInfo.AllForeignKeys
			Yield New DropTableConstraintAction(fk.Table, fk.Name)
		Next
		' A key on several columns is dropped once: the next column of the table reads the keys left.
		Me.ColumnInfo.Table.ForgetForeignKeys()
		' Yielded last, so the column is dropped only after its constraints. This drop uses the
		' Connection property.
		Yield New ExecuteNonQueryAction(DropSentence.ToInstruction) With {.Connection = Connection}
	End Function
End Class
