' Builds and runs CREATE INDEX, or CREATE UNIQUE INDEX, on one column of a table. The statement
' carries no index name, so the database chooses one. ToString returns the same SQL, so the action
' describes itself by its exact statement.
Imports Crono.Sql

Public Class CreateTableIndexAction
    Inherits EngineAction
    Private ReadOnly Table As IIdentifier
    Private ReadOnly ColumnName As String
    Private ReadOnly IsUnique As Boolean

    Public Sub New(table As IIdentifier, columnName As String, isUnique As Boolean)
        Me.Table = table
        Me.ColumnName = columnName
        Me.IsUnique = isUnique
    End Sub

    Public Function CreateSentence() As String
        Dim column = ColumnName.EncorchetaSiToca
        If IsUnique Then
            Return $"CREATE UNIQUE INDEX ON {Table.FullName}({column})"
        Else
            Return $"CREATE INDEX ON {Table.FullName}({column})"
        End If
    End Function

    Public Overrides Sub Invoke(engine As EngineContext)
        ExecuteNonQuery(CreateSentence, engine)
    End Sub

    Public Overrides Function ToString() As String
        Return CreateSentence()
    End Function

End Class
