' Drops a view using the SQL text from the identifier's DropViewIfExistsSql and runs it on an
' optionally set connection; ToString returns that same text.
Imports Sydadex.Sql

Public Class DropViewIfExistsAction
    Inherits EngineAction

    Private Property TargetView As Sydadex.Sql.IIdentifier
    Public Property Connection As Sydadex.Sql.IDataSource

    Public Sub New(view As Sydadex.Sql.IIdentifier)
        Me.TargetView = view
    End Sub

    Public Function DropSentence() As String
        Return TargetView.DropViewIfExistsSql
    End Function

    Public Overrides Sub Invoke(engine As EngineContext)
        ' Connection may be left unset; IfIsNull chooses between it and the engine's own
        ' connection.
        Dim conn = Connection.IfIsNull(engine.Connection)
        ExecuteNonQuery(conn, DropSentence(), engine)
    End Sub

    Public Overrides Function ToString() As String
        Return DropSentence()
    End Function

End Class
