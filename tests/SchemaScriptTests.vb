Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' The explorer's creation script of a whole schema, run as written on PostgreSQL through ODBC.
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

End Class
