' Builds a DROP INDEX statement from the stored index and table, runs it via ExecuteNonQuery when
' invoked, and returns the same text from ToString.
Imports Sydadex.Sql

Public Class DropTableIndexAction
    Inherits EngineAction

    Private ReadOnly TargetTable As Sydadex.Sql.IIdentifier
    Private ReadOnly TargetIndex As TableIndex

    Public Sub New(table As Sydadex.Sql.IIdentifier, index As TableIndex)
        Me.TargetTable = table
        Me.TargetIndex = index
    End Sub

    Public Function DropSentence() As String
        ' Only the index name goes through EncorchetaSiToca, while the table name is inserted
        ' straight from FullName.
        Return $"DROP INDEX {TargetIndex.Name.EncorchetaSiToca} ON {TargetTable.FullName}"
    End Function

    Public Overrides Sub Invoke(engine As EngineContext)
        ExecuteNonQuery(DropSentence(), engine)
    End Sub

    Public Overrides Function ToString() As String
        Return DropSentence()
    End Function

End Class
