Imports Sydadex.Sql
Imports ValmeZo
Imports Sydadex.Etl

''' <summary>
''' The explorer's actions on a whole schema (its creation script, dropping its tables and views, or columns), run
''' on PostgreSQL through ODBC.
''' </summary>
<Collection("ODBC database")>
Public Class SchemaScriptTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub SchemaScriptWritesReferencedTablesFirst()
        Dim ds = Source()
        Scalar("DROP SCHEMA IF EXISTS schema_script CASCADE; CREATE SCHEMA schema_script;
                CREATE TABLE schema_script.c (id integer PRIMARY KEY);
                CREATE TABLE schema_script.b (id integer PRIMARY KEY, c integer CONSTRAINT fk_b_c REFERENCES schema_script.c (id));
                CREATE TABLE schema_script.a (id integer PRIMARY KEY, b integer CONSTRAINT fk_a_b REFERENCES schema_script.b (id)); SELECT 1")
        Dim script = ds.GetTablesInfo("SchemaName='schema_script'").CreateTablesSydadexSql
        Scalar("DROP TABLE schema_script.a, schema_script.b, schema_script.c; SELECT 1")
        ds.ExecuteNonQuery(script)
        Assert.Equal(2L, CLng(Scalar("SELECT count(*) FROM information_schema.table_constraints WHERE table_schema = 'schema_script' AND constraint_type = 'FOREIGN KEY'")))
    End Sub

    <Fact>
    Public Sub DroppingTablesWithTheirViewDropsTheViewFirst()
        Dim ds = Source()
        Scalar("DROP SCHEMA IF EXISTS schema_drop CASCADE; CREATE SCHEMA schema_drop;
                CREATE TABLE schema_drop.t (id integer); CREATE VIEW schema_drop.v AS SELECT id FROM schema_drop.t; SELECT 1")
        ds.NewEngineContext.Execute(New DropMultipleTablesAction(ds.GetTablesInfo("SchemaName='schema_drop'")))
        Assert.Empty(ds.GetTablesInfo("SchemaName='schema_drop'"))
    End Sub

    <Fact>
    Public Sub DroppingBothColumnsOfAForeignKeyDropsTheKeyOnce()
        Dim ds = Source()
        Scalar("DROP SCHEMA IF EXISTS schema_cols CASCADE; CREATE SCHEMA schema_cols; CREATE TABLE schema_cols.p (a int, b int, PRIMARY KEY (a, b));
                CREATE TABLE schema_cols.h (id int, a int, b int, CONSTRAINT fk_h FOREIGN KEY (a, b) REFERENCES schema_cols.p (a, b)); SELECT 1")
        Dim h = ds.GetTableInfo("schema_cols.h".ToIdentifier)
        ds.NewEngineContext.Execute(New DropTableColumnsAction(h.Columns.Where(Function(c) c.ColumnName <> "id").ToList))
        Assert.Equal({"id"}, ds.GetTableInfo("schema_cols.h".ToIdentifier).Columns.Select(Function(c) c.ColumnName))
    End Sub

End Class
