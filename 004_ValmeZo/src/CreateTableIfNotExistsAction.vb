' Creates a database table from a data reader and a table identifier. Invoke picks the data source
' through IfIsNull from the constructor's connection and the engine's connection, then runs the
' statement that CreateTableBuilder produces.
Imports System.Data
Imports Crono.Sql

Public Class CreateTableIfNotExistsAction
    Inherits EngineAction
    Private ReadOnly Reader As IDataReader
    Private ReadOnly Table As IIdentifier
    Private ReadOnly Connection As IDataSource

    Public Sub New(ds As IDataSource, reader As IDataReader, table As IIdentifier)
        Me.Connection = ds
        Me.Reader = reader
        Me.Table = table
    End Sub

    Public Overrides Sub Invoke(engine As EngineContext)
        Dim ds = Connection.IfIsNull(engine.Connection)
        Dim sentence = CreateTableBuilder.GetCreateTable(Reader, Table)
        ExecuteNonQuery(ds, sentence, engine)
    End Sub

    Public Overrides Function ToString() As String
        Return "CREATE TABLE IF NOT EXISTS"
    End Function

End Class
