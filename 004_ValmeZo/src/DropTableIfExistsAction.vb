' Drops a table if it exists: first each foreign key that references it, then the table.
Imports Sydadex.Sql
Public Class DropTableIfExistsAction
	Inherits EngineAction

	Private Property Table As TableInfo

	Public Sub New(table As TableInfo)
		Me.Table=table
	End Sub

	Public Overrides Sub Invoke(engine As EngineContext)
		Execute(Me.SubActions, engine)
	End Sub

	Public Overrides Function toString() As String
		Return Language.Literals.DeleteTableParameter.StringFormat(Table.FullTableName)
	End Function

	Protected Overrides Iterator Function CreateActions As IEnumerable(Of EngineAction)
		' Any exception from reading the referencing keys is not caught here, unlike in
		' DropTableAction.
		For Each fk In Table.GetReferencedForeignKeys
			Yield New DropTableConstraintAction(fk)
		Next
		' Yielded after every constraint drop.
		Yield New ExecuteNonQueryAction(Table.DropIfExistsSql)
	End Function

End Class
