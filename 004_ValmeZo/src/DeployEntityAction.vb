' Deploys one entity's table: it creates or alters the table, then either fills it as an
' enumeration or adds its foreign keys and runs its static initialization method.
Imports Sydadex.Sql

Public Class DeployEntityAction
	Inherits EngineAction

	ReadOnly Database As Database
	ReadOnly Type As Type
	Public Sub New(dbase As Database, entityType As Type)
		Database=dbase
		[Type]=entityType
	End Sub

	Public Overrides Sub Invoke(engine As EngineContext)
		Dim cmd = DB.CreateOrAlterTableOf(Type)
		Database.ExecuteNonQuery(cmd)
		' Enumeration entities stop after their rows are initialized, so they get no foreign keys
		' and no initialization call.
		If Type.IsEnumEntityType Then
			cmd=DB.InitializeEnumerationTableOf(Type)
			Database.ExecuteNonQuery(cmd)
			Exit Sub
		End If
		Dim definition=CType(Type.ConcreteType, EntityType)
		' Foreign keys are added only after this table exists.
		For Each f In definition.Relations
			Database.ExecuteNonQuery(f.AddForeignKeySentence)
		Next
		Dim init=Type.InitializationMethod
		If init IsNot Nothing Then init.InvokeStatic(Database)
	End Sub

	Public Overrides Function toString() As String
		Return String.Format(Language.Literals.DeployTableParameter, DB.TableNameOf([Type]).EntrecomillaDoble)
	End Function
End Class
