' Describes one index from an index metadata row and turns it into text: a readable description, a
' uniqueness and clustering phrase, and a DROP INDEX statement.
Imports Sydadex.Sql

Public Class IndexInfo
    Inherits ItemInfo(Of SydadexViews.Indexes)

    Property IndexName As String
    Property IsClustered As String  ' “NONCLUSTERED” Y “CLUSTERED” 
    Property IsUnique As String       ' “NONUNIQUE”, “UNIQUE” Y “”; pero es “” se entiende como “NONUNIQUE”.
    Property IsPrimaryKey As Boolean
    Property IsDisabled As Boolean
    Property SchemaName As String
    Property TableName As String
    Property ColumnsCount As Integer
    Property ColumnName As String

    Property ConstraintName As String

    Sub New(row As DataRow)
        MyBase.New(row)
    End Sub
    Function SqlDescription() As String

        Dim columnType As String = Nothing
        ' The primary-key check runs first, so a unique primary key is still described as PRIMARY
        ' KEY.
        If IsPrimaryKey Then
            columnType = "PRIMARY KEY"
        ElseIf IsUnique = "UNIQUE" Then
            columnType = "UNIQUE INDEX"
        Else
            columnType = "NONUNIQUE INDEX"
        End If

        Return String.Format("{0} {1}", columnType, IndexName.EncorchetaSiToca)

    End Function

    Function UniqueIndexType() As String

        Dim lis As New List(Of String)

        ' Clustering is added only when a uniqueness value exists, so a null IsUnique leaves the
        ' list empty even for a clustered index.
        If IsUnique Is Nothing = False Then
            lis.Add(IsUnique)

            If IsClustered = "CLUSTERED" Then
                lis.Add(IsClustered)
            End If

        End If

        Return lis.JoinSpace.NullIfEmpty

    End Function

    Function TableIdentifier() As IIdentifier
        Return String.Format("[{0}].[{1}]", SchemaName, TableName).ToIdentifier
    End Function

    Function DropSql() As String
        ' The index name is placed inside brackets as given, and the table part comes from
        ' TableIdentifier.
        Return $"DROP INDEX [{Me.IndexName}] ON {Me.TableIdentifier.FullName}"
    End Function

End Class
