' Drops one named constraint from a table. The four constructors only differ in where the name
' comes from: a plain string, a foreign key, an index's constraint name or a table constraint.
Imports Sydadex.Sql
Public Class DropTableConstraintAction
	Inherits EngineAction
	ReadOnly Table As IIdentifier
	ReadOnly ConstraintName As String
	Public Sub New(table As IIdentifier, constraintName As String)
		Me.Table = table
		Me.ConstraintName=constraintName
	End Sub

	Public Sub New(foreignKey As ForeignKey)
		Me.Table=foreignKey.Table
		Me.ConstraintName=foreignKey.Name
	End Sub

	Public Sub New(table As IIdentifier, index As TableIndex)
		Me.Table=table
		Me.ConstraintName=index.ConstraintName
	End Sub

	Public Sub New(table As IIdentifier, constraint As TableConstraint)
		Me.Table=table
		Me.ConstraintName=constraint.Name
	End Sub

	Public Function DropSentence As String
		Return Table.DropConstraintSql(ConstraintName)
	End Function

	Public Overrides Sub Invoke(engine As EngineContext)
		' No connection is passed here, unlike the other drop actions, which set one on their
		' ExecuteNonQueryAction.
		ExecuteNonQuery(DropSentence, engine)
	End Sub

	Public Overrides Function toString() As String
		' Shows the drop SQL itself.
		Return DropSentence()
	End Function

End Class
