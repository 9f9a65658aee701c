Imports Sydadex.Sql

Public Class DropDatabaseAction
	Inherits EngineAction
	ReadOnly DatabaseName As String
	''' <summary>
	''' Elimina la base de datos
	''' </summary>
	''' <param name="databaseName">El nombre de la base de datos conencatenado con el del servidor</param>
	Public Sub New(databaseName As String)
		Me.DatabaseName=databaseName
	End Sub

	Public Function DropSql() As String
		Return String.Format("DROP DATABASE {0}", DatabaseName.EncorchetaSiToca)
	End Function

	Public Overrides Sub Invoke(engine As EngineContext)
		Dim cn As DatasourceSqlServer = DirectCast(engine.Connection, DatasourceSqlServer)
		' The connection stops targeting this database, because SQL Server cannot drop a database
		' that is in use.
		cn.DatabaseName = Nothing
		Dim disconnect = $"ALTER DATABASE {DatabaseName.EncorchetaSiToca} SET single_user with rollback immediate;"
		Dim drop = DropSql()
		' Single-user mode must come before the drop so that other open sessions do not block it.
		Me.ExecuteNonQuery(cn, disconnect, engine)
		Me.ExecuteNonQuery(cn, drop, engine)
		Logger.WriteLine(String.Format(Language.Literals.DataBaseParameterBetweenQuotesHasBeenDeleted, DatabaseName))
	End Sub

End Class
