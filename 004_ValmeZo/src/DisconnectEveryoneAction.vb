Imports Sydadex.Sql

<SDL("DISCONNECT EVERYONE")>
Public Class DisconnectEveryoneAction
	Inherits EngineAction

	Public Property Connection As IDataSource
	Public Property DatabaseName As String

	''' <summary>
	''' ALTER DATABASE @dbName SET single_user with rollback immediate;
	''' ALTER DATABASE @dbName SET MULTI_USER; 
	''' </summary>
	Public Overrides Sub Invoke(engine As EngineContext)
		' Falls back to the engine connection when none is set.
		Dim c=Connection.IfIsNull(engine.Connection)
		Dim str As New Text.StringBuilder
		' Rolling back and dropping other sessions frees the database. Returning to MULTI_USER
		' leaves it usable again.
		str.AppendLine($"ALTER DATABASE {DatabaseName.Encorcheta} SET single_user with rollback immediate;")
		str.AppendLine($"ALTER DATABASE {DatabaseName.Encorcheta} SET MULTI_USER;")
		ExecuteNonQuery(c, str.ToString, engine)
	End Sub

End Class
