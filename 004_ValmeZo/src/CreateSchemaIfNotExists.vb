' Runs the schema-creation SQL built by CreateSchemaIfNotExistsSql from the name converted with
' ToIdentifier. It uses the Connection property through IfIsNull, with the engine's connection as
' the fallback. ToString returns the same SQL.
Imports Sydadex.Sql

Public Class CreateSchemaIfNotExists
    Inherits EngineAction
    Private ReadOnly SchemaName As String

    Public Property Connection As IDataSource

    Public Sub New(schemaName As String)
        Me.SchemaName = schemaName
    End Sub

    Public Overrides Sub Invoke(engine As EngineContext)

        Dim cnx = Connection.IfIsNull(engine.Connection)


        ExecuteNonQuery(cnx, SydadexSql, engine)

    End Sub

    Private Function SydadexSql() As String
        Return ExtensionesDeIForeignKey.CreateSchemaIfNotExistsSql(SchemaName.ToIdentifier)
    End Function

    Public Overrides Function ToString() As String

        Return SydadexSql()

    End Function

End Class
