Imports System.Data
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' What the transpiler writes for each dialect, run on the PostgreSQL test database through ODBC and read as
''' SQL Server text: DISTINCT of catalog queries and their ORDER BY, TRUE / FALSE, and nameless indexes.
''' </summary>
<Collection("ODBC database")>
Public Class TranspileDialectTests
    Inherits OdbcDatabaseTests


    ''' <summary>
    ''' The first query orders by its only selected column, so repeated cities merge into three
    ''' rows. The second orders by Ciudad, which it does not select, so all seven clients come back,
    ''' ordered by city and then by name.
    ''' </summary>
    <Theory>
    <InlineData("SELECT [Ciudad] FROM DATABASE [Ventas] ORDER BY [Ciudad] DESC", "Sevilla Madrid Lyon")>
    <InlineData("SELECT [Cliente] FROM DATABASE [Ventas] ORDER BY [Ciudad], [Cliente]", "Eva Adela Alba Ana Amparo Andrés Luis")>
    Public Sub ACatalogQueryIsDistinctOnlyWhenItOrdersByItsOwnColumns(sql As String, expected As String)
        Dim cat = CatalogQueryTests.Catalog()
        Dim dt = cat.ExecuteQuery(New SydadexSqlExecutionRequest(sql, cat.EngineContext))
        Assert.Equal(expected, String.Join(" ", dt.Rows.Cast(Of DataRow).Select(Function(r) r(0))))
    End Sub

    <Fact>
    Public Sub TrueAndFalseReachASourceWithoutDialectAsWrittenAndSqlServerAsBits()
        ' The schema is rebuilt, so the table holds just these two rows. The final SELECT 1 gives
        ' Scalar a value to return.
        Scalar("DROP SCHEMA IF EXISTS dialect_t CASCADE; CREATE SCHEMA dialect_t;
                CREATE TABLE dialect_t.tareas (id integer, hecha boolean, archivada boolean);
                INSERT INTO dialect_t.tareas VALUES (1, true, false), (2, false, false); SELECT 1")
        Dim generic As New DatasourceGeneric With {.ConnectionString = ConnectionString}
        Dim sql = "UPDATE dialect_t.tareas SET archivada = TRUE WHERE hecha = FALSE"
        ' On a source without a dialect the text runs as written. Only row 2 has hecha false, so
        ' it alone becomes archivada.
        generic.ExecuteNonQuery(sql)
        Assert.Equal(2, CInt(generic.ExecuteQuery("SELECT id FROM dialect_t.tareas WHERE archivada = TRUE").Rows(0)(0)))
        Dim sqlServer As New DatasourceSqlServer With {.Server = "localhost", .DatabaseName = "Tareas"}
        ' The same text written for SQL Server turns TRUE and FALSE into 1 and 0.
        Assert.Equal("UPDATE dialect_t.tareas SET archivada = 1 WHERE hecha = 0", String.Join(" ", sql.Transpile(sqlServer.NewEngineContext())).Trim())
    End Sub

    <Fact>
    Public Sub ANamelessIndexIfNotExistsGetsItsNameOnPostgreSqlAndInTheSqlServerGuard()
        Scalar("DROP SCHEMA IF EXISTS dialect_i CASCADE; CREATE SCHEMA dialect_i; CREATE TABLE dialect_i.tareas (id integer, hecha boolean); SELECT 1")
        Dim sql = "CREATE INDEX IF NOT EXISTS ON dialect_i.tareas (hecha)"
        ' Run twice: the second run must find the index that the first one created.
        Source().ExecuteNonQuery(sql)
        Source().ExecuteNonQuery(sql)
        ' Only one index exists, named IX_ followed by the table and the column.
        Assert.Equal("IX_tareas_hecha", CStr(Scalar("SELECT string_agg(indexname, ' ') FROM pg_indexes WHERE schemaname = 'dialect_i'")))
        ' The transpiled SQL Server text puts the same name inside a sys.indexes guard. Line
        ' endings are normalized to LF before comparing.
        Assert.Equal("IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'IX_tareas_hecha' AND object_id = OBJECT_ID(N'[dialect_i].[tareas]'))" & vbLf &
                     "CREATE INDEX [IX_tareas_hecha] ON dialect_i.tareas (hecha)", String.Join(vbLf, sql.Transpile()).Replace(vbCrLf, vbLf))
    End Sub

End Class
