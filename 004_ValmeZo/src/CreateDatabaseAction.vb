' Builds a CREATE DATABASE IF NOT EXISTS statement from the given name, passed through
' EncorchetaSiToca. Invoke runs that statement through ExecuteNonQuery, and ToString returns the
' same text.
Imports Sydadex.Sql

''' <summary>
''' Crea una base de datos
''' </summary>
Public Class CreateDatabaseAction

    Inherits EngineAction

    Private ReadOnly DatabaseName As String

    Public Sub New(databaseName As String)
        Me.DatabaseName = databaseName
    End Sub

    Public ReadOnly Property SydadexSql As String
        Get
            Return $"CREATE DATABASE IF NOT EXISTS {DatabaseName.EncorchetaSiToca}"
        End Get
    End Property

    Public Overrides Sub Invoke(engine As EngineContext)

        ' The statement runs on a clone from CloneWithoutDefaultDatabase, not on the engine's own
        ' connection.
        Dim cnx = engine.Connection.CloneWithoutDefaultDatabase

        ExecuteNonQuery(cnx, SydadexSql, engine)

    End Sub

    Public Overrides Function ToString() As String

        Return SydadexSql

    End Function

End Class
