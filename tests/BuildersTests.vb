Imports System.IO
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>A row of builders.fichas, written by the entity layer.</summary>
<TableName("builders.fichas", GetType(FichasDatabase))>
Public Interface IFicha
    <PrimaryKey> Property Codigo As String
    Property Texto As String
End Interface

Public Class Ficha
    Inherits Entity
    Implements IFicha
    Public Property Codigo As String Implements IFicha.Codigo
    Public Property Texto As String Implements IFicha.Texto
End Class

''' <summary>
''' Named as the database type in IFicha's TableName attribute.
''' </summary>
Public Class FichasDatabase
    Inherits Database
End Class

''' <summary>
''' The SQL builders and the entities on the PostgreSQL of the ODBC tests (and their T-SQL as text),
''' the grid formats and the language setting.
''' </summary>
<Collection("ODBC database")>
Public Class BuildersTests
    Inherits OdbcDatabaseTests

    Private Shared Function TSql(sydadexSql As String) As String
        ' Transpile returns lines; joining them and collapsing whitespace to single spaces lets
        ' the result be compared with one-line strings.
        Return Text.RegularExpressions.Regex.Replace(String.Join(vbLf, sydadexSql.Transpile()), "\s+", " ").Trim()
    End Function

    Private Shared Function Rows() As String
        ' string_agg of no rows is NULL, so coalesce returns "" for an empty table. For example,
        ' rows (1,'otro') and (2,'dos') give "1:otro,2:dos".
        Return CStr(Scalar("SELECT coalesce(string_agg(id || ':' || texto, ',' ORDER BY id), '') FROM builders.notas"))
    End Function

    <Fact>
    Public Sub BuildersInsertUpdateMergeAndDeleteTheirRows()
        ' Dropping the schema makes each run start empty; the closing SELECT 1 gives Scalar a
        ' value to return.
        Scalar("DROP SCHEMA IF EXISTS builders CASCADE; CREATE SCHEMA builders; CREATE TABLE builders.notas (id integer PRIMARY KEY, texto varchar(20)); SELECT 1")
        Dim ds = Source()
        Dim insert As New InsertBuilder("builders.notas")
        insert.AddColumn("id", 1)
        insert.AddColumn("texto", "uno")
        insert.ExecuteNonQuery(ds)
        Assert.Equal("1:uno", Rows())

        Dim update As New UpdateBuilder("builders.notas")
        update.AddKeyColumn("id", 1)
        update.AddColumn("texto", "otro")
        ' The builder's text is checked as T-SQL before the same builder runs on PostgreSQL.
        Assert.Equal("UPDATE [builders].[notas] SET [texto] = 'otro' WHERE [id] = 1", TSql(update.SydadexSql))
        update.ExecuteNonQuery(ds)
        Assert.Equal("1:otro", Rows())

        Dim merge As MergeBuilder = Nothing
        ' Row 1 already exists, so its merge changes nothing and "no" is never written (the
        ' asserted MERGE has only a WHEN NOT MATCHED branch). Row 2 is inserted.
        For Each row In {(1, "no"), (2, "dos")}
            ' A new builder for each row; merge keeps the last one, row 2, for the text check
            ' after the loop.
            merge = New MergeBuilder("builders.notas".ToIdentifier)
            merge.AddKeyColumn("id", row.Item1)
            merge.AddColumn("texto", row.Item2)
            merge.ExecuteNonQuery(ds)
        Next
        Assert.Equal("1:otro,2:dos", Rows())
        Assert.Equal("MERGE INTO [builders].[notas] AS t USING (SELECT 2 [id]) AS s ON t.[id] = s.[id] WHEN NOT MATCHED THEN INSERT ([id], [texto]) VALUES (2, 'dos');", TSql(merge.SydadexSql))

        Dim delete As New DeleteBuilder("builders.notas")
        delete.AddWhere("id = 1")
        delete.ExecuteNonQuery(ds)
        Assert.Equal("2:dos", Rows())
        ' A list of no values matches no row.
        delete = New DeleteBuilder("builders.notas")
        delete.AddWhere(New SqlColumn(Of Integer)("id"), New Integer() {})
        delete.ExecuteNonQuery(ds)
        Assert.Equal("2:dos", Rows())
    End Sub

    <Fact>
    Public Sub AnEntityIsInsertedUpdatedAndDeleted()
        ' The quoted names keep their case in PostgreSQL, matching the properties Codigo and
        ' Texto; unquoted ones would fold to lowercase.
        Scalar("CREATE SCHEMA IF NOT EXISTS builders; DROP TABLE IF EXISTS builders.fichas; CREATE TABLE builders.fichas (""Codigo"" varchar(10) PRIMARY KEY, ""Texto"" varchar(20)); SELECT 1")
        Dim db As New FichasDatabase With {.Connection = Source()}
        ' The entity is created through db, so each AcceptChanges writes its pending change: first
        ' an insert, then an update, then the delete.
        Dim ficha = db.CreateEntity(Of Ficha)()
        ficha.Codigo = "A"
        ficha.Texto = "uno"
        db.AcceptChanges()
        Assert.Equal("uno", CStr(Scalar("SELECT ""Texto"" FROM builders.fichas WHERE ""Codigo"" = 'A'")))
        Assert.Equal("INSERT [builders].[fichas] ([Codigo], [Texto]) SELECT 'A', 'uno'", TSql(db.ExecutedSentences.Last))

        ficha.Texto = "dos"
        db.AcceptChanges()
        Assert.Equal("dos", CStr(Scalar("SELECT ""Texto"" FROM builders.fichas WHERE ""Codigo"" = 'A'")))
        Assert.Equal("UPDATE [builders].[fichas] SET [Texto] = 'dos' WHERE [Codigo] = 'A'", TSql(db.ExecutedSentences.Last))

        ficha.Delete()
        db.AcceptChanges()
        Assert.Equal(0L, Convert.ToInt64(Scalar("SELECT count(*) FROM builders.fichas")))
        ' Unlike the UPDATE, this DELETE text has no spaces around "=".
        Assert.Equal("DELETE FROM [builders].[fichas] WHERE [Codigo]='A'", TSql(db.ExecutedSentences.Last))
    End Sub

    <Fact>
    Public Sub AQueryOrderedByTwoColumnsListsThemWithACommaInItsOrderBy()
        Dim query As New QueryBuilder
        query.AddColumn("Name", "[Author Name]")
        query.AddOrderBy("Name")
        ' True makes this key descending, hence "[Id] DESC" after the comma.
        query.AddOrderBy("Id", True)
        Assert.EndsWith("ORDER BY [Name], [Id] DESC", Text.RegularExpressions.Regex.Replace(query.SydadexSql, "\s+", " ").Trim())
    End Sub

    <Fact>
    Public Sub ARowWhoseKeyChangedIsUpdatedWhereItsOldKeyWas()
        Dim dt As New DataTable("notas")
        dt.Columns.Add("id", GetType(Integer))
        dt.Columns.Add("texto", GetType(String))
        dt.PrimaryKey = {dt.Columns("id")}
        dt.Rows.Add(1, "uno")
        ' AcceptChanges stores id 1 as the original value, so the change below leaves the row
        ' Modified with its old key still known.
        dt.AcceptChanges()
        dt.Rows(0)("id") = 2
        ' The WHERE uses the original key 1 and the SET lists only texto, so the new id 2 is not
        ' written.
        Assert.Equal("UPDATE notas SET texto='uno' WHERE id=1", dt.DataAdapterSentence(SqlDialect.Ansi).Trim())
    End Sub

    <Fact>
    Public Sub DateAndCustomFormatsGiveTheirGridFormat()
        ' The appearance, search, header-filter and filter-row elements are set along with the
        ' columns before the JSON is built.
        Dim grid As New DxGrid With {
            .Columns = New List(Of GridColumnElement) From {New GridColumnElement With {.Name = "Fecha", .Format = "d"}, New GridColumnElement With {.Name = "Dia", .Format = "dd.MM.yyyy"}},
            .Data = New List(Of Dictionary(Of String, Object)),
            .Appearance = New AppearanceElement, .SearchPanel = New SearchPanelElement, .HeaderFilter = New HeaderFilterElement, .FilterRow = New FilterRowElement}
        Dim columns = grid.DevExpressChartJson.GetProperty("columns")
        ' The standard format "d" becomes "shortdate", while a custom pattern such as "dd.MM.yyyy"
        ' is passed through as it is.
        Assert.Equal("shortdate", columns(0).GetProperty("format").GetProperty("type").GetString())
        Assert.Equal("dd.MM.yyyy", columns(1).GetProperty("format").GetProperty("type").GetString())
    End Sub

End Class
