' Drops a table through child actions. When a connection is given, each foreign key that
' references the table is dropped first, and then the table itself is dropped.
Imports Sydadex.Sql
Public Class DropTableAction
	Inherits EngineAction
	ReadOnly Table As IIdentifier
	ReadOnly Connection As IDataSource
	Public Sub New(table As IIdentifier, Optional ds As IDataSource = Nothing)
		Me.Table=table
		Me.Connection = ds
	End Sub

	Public Overrides Sub Invoke(engine As EngineContext)
		Execute(Me.SubActions, engine)
	End Sub

	Private Function TryGetForeignKeys() As IEnumerable(of ForeignKeyInfo)
		' Any failure while reading the metadata gives an empty list, so the table drop is still
		' attempted.
		Try
			Return Connection.GetReferencedForeignKeysMetadata(Table)
		Catch ex As Exception
			Return New ForeignKeyInfo() {}
		End Try
	End Function

	Public Overrides Function toString() As String
		Return String.Format(Language.Literals.DeleteTableParameterParenthesesAndTheAffectedFks, Table.FullName)
	End Function

	Protected Overrides Iterator Function CreateActions As IEnumerable(of EngineAction)
		' Without a connection no foreign keys are looked up, and the table drop action gets
		' Nothing as its connection.
		If Connection IsNot Nothing Then
			For Each fk In TryGetForeignKeys()
				Yield New ExecuteNonQueryAction(fk.DropSql) With {.Connection = Connection}
			Next
		End If
		' Yielded last, after every foreign key drop.
		Yield New ExecuteNonQueryAction(Table.DropTableSql) With {.Connection = Connection}
	End Function
End Class
