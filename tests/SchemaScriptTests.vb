Imports Sydadex.Sql
Imports ValmeZo
Imports Sydadex.Etl

''' <summary>
''' The database explorer on PostgreSQL through ODBC (Ansi dialect): its actions on a whole schema (its creation script,
''' dropping its tables and views, or columns), functions of one name or taking an array, the defaults in a table's
''' creation script, and a table's constraints.
''' </summary>
<Collection("ODBC database")>
Public Class SchemaScriptTests
    Inherits OdbcDatabaseTests

    ''' <summary>
    ''' Builds a chain of foreign keys, a to b to c, so the recreated script only runs if each
    ''' referenced table is created before the table that references it.
    ''' </summary>
    <Fact>
    Public Sub SchemaScriptWritesReferencedTablesFirst()
        Dim ds = Source()
        ' Dropping the schema with CASCADE and creating it again makes each run start from the
        ' same three tables, whatever an earlier run left behind; the closing SELECT 1 gives
        ' Scalar a row to return.
        Scalar("DROP SCHEMA IF EXISTS schema_script CASCADE; CREATE SCHEMA schema_script;
                CREATE TABLE schema_script.c (id integer PRIMARY KEY);
                CREATE TABLE schema_script.b (id integer PRIMARY KEY, c integer CONSTRAINT fk_b_c REFERENCES schema_script.c (id));
                CREATE TABLE schema_script.a (id integer PRIMARY KEY, b integer CONSTRAINT fk_a_b REFERENCES schema_script.b (id)); SELECT 1")
        ' The script is read while the tables still exist; they are dropped next, so running it
        ' has to recreate all three.
        Dim script = ds.GetTablesInfo("SchemaName='schema_script'").CreateTablesSydadexSql
        ' All three tables are named in one DROP, which PostgreSQL accepts even though they
        ' reference each other.
        Scalar("DROP TABLE schema_script.a, schema_script.b, schema_script.c; SELECT 1")
        ds.ExecuteNonQuery(script)
        ' Both keys, fk_b_c and fk_a_b, must come back, so a count below 2 means the script lost a
        ' constraint.
        Assert.Equal(2L, CLng(Scalar("SELECT count(*) FROM information_schema.table_constraints " &
                                     "WHERE table_schema = 'schema_script' AND constraint_type = 'FOREIGN KEY'")))
    End Sub

    <Fact>
    Public Sub DroppingTablesWithTheirViewDropsTheViewFirst()
        Dim ds = Source()
        ' The view reads the table, so PostgreSQL will not drop the table while the view is still
        ' there unless CASCADE is used.
        Scalar("DROP SCHEMA IF EXISTS schema_drop CASCADE; CREATE SCHEMA schema_drop;
                CREATE TABLE schema_drop.t (id integer); CREATE VIEW schema_drop.v AS SELECT id FROM schema_drop.t; SELECT 1")
        ' The listing for the schema includes the view along with the table, and the action is
        ' given both together; it has to drop v before t.
        ds.NewEngineContext.Execute(New DropMultipleTablesAction(ds.GetTablesInfo("SchemaName='schema_drop'")))
        ' An empty listing shows that the table and the view are both gone.
        Assert.Empty(ds.GetTablesInfo("SchemaName='schema_drop'"))
    End Sub

    <Fact>
    Public Sub DroppingBothColumnsOfAForeignKeyDropsTheKeyOnce()
        Dim ds = Source()
        ' The key fk_h spans both a and b, so dropping either column alone would already affect
        ' it.
        Scalar("DROP SCHEMA IF EXISTS schema_cols CASCADE; CREATE SCHEMA schema_cols; CREATE TABLE schema_cols.p (a int, b int, PRIMARY KEY (a, b));
                CREATE TABLE schema_cols.h (id int, a int, b int, CONSTRAINT fk_h FOREIGN KEY (a, b) REFERENCES schema_cols.p (a, b)); SELECT 1")
        Dim h = ds.GetTableInfo("schema_cols.h".ToIdentifier)
        ' Every column but id goes in one action, so a and b share the same key, and that key must
        ' be dropped only once.
        ds.NewEngineContext.Execute(New DropTableColumnsAction(h.Columns.Where(Function(c) c.ColumnName <> "id").ToList))
        ' Only id is left, which shows that both columns and their shared key were removed without
        ' an error.
        Assert.Equal({"id"}, ds.GetTableInfo("schema_cols.h".ToIdentifier).Columns.Select(Function(c) c.ColumnName))
    End Sub

    <Fact>
    Public Sub OverloadedFunctionsKeepTheirOwnParametersAndOneIsDropped()
        Dim ds = Source()
        ' Two functions share the name f and differ only in their parameter, integer or text.
        Scalar("DROP SCHEMA IF EXISTS explorer_overload CASCADE; CREATE SCHEMA explorer_overload;
                CREATE FUNCTION explorer_overload.f(x integer) RETURNS integer AS 'SELECT 1' LANGUAGE sql;
                CREATE FUNCTION explorer_overload.f(y text) RETURNS integer AS 'SELECT 2' LANGUAGE sql; SELECT 1")
        Dim routines = ds.GetRoutinesInfo("SchemaName='explorer_overload'")
        ' The text overload is picked by the end of its declaration, so each routine must carry
        ' its own parameter list rather than one shared by the name.
        ds.NewEngineContext.Execute(New DropMultipleRoutinesAction(routines.Where(Function(r) r.Declaration.EndsWith("(y text)"))))
        ' The integer overload must survive; its declaration reads as FUNCTION, then the bracketed
        ' schema and name, then its parameters as written.
        Assert.Equal({"FUNCTION [explorer_overload].[f](x integer)"},
                     ds.GetRoutinesInfo("SchemaName='explorer_overload'").Select(Function(r) r.Declaration))
    End Sub

    <Fact>
    Public Sub CreationScriptKeepsTheDefaultsOfPostgreSqlColumns()
        Dim ds = Source()
        ' Covers a serial key, a function default and a literal default with a length-limited
        ' type.
        Scalar("DROP SCHEMA IF EXISTS explorer_defaults CASCADE; CREATE SCHEMA explorer_defaults;
                CREATE TABLE explorer_defaults.t (id serial PRIMARY KEY, created timestamp DEFAULT now(), n varchar(5) DEFAULT 'a'); SELECT 1")
        ' A one-element array lets a single table use the same script extension as a whole schema.
        Dim script = {ds.GetTableInfo("explorer_defaults.t".ToIdentifier)}.CreateTablesSydadexSql
        Scalar("DROP TABLE explorer_defaults.t; SELECT 1")
        ds.ExecuteNonQuery(script)
        ' The id column is expected to read back with no default; now() and the varchar literal
        ' with its cast keep PostgreSQL's own spelling after the round trip.
        Assert.Equal({Nothing, "now()", "'a'::character varying"},
                     ds.GetTableInfo("explorer_defaults.t".ToIdentifier).Columns.Select(Function(c) CStr(c.ColumnDefault)))
    End Sub

    <Fact>
    Public Sub NotNullColumnsAreNoConstraints()
        Dim ds = Source()
        ' The column is NOT NULL and also has a named CHECK that tests the same condition.
        Scalar("DROP SCHEMA IF EXISTS explorer_notnull CASCADE; CREATE SCHEMA explorer_notnull;
                CREATE TABLE explorer_notnull.t (id integer NOT NULL CONSTRAINT ck_t CHECK (id IS NOT NULL)); SELECT 1")
        ' Only the named CHECK is listed, so a NOT NULL column adds nothing to a table's
        ' constraints.
        Assert.Equal({"ck_t"}, ds.GetTableInfo("explorer_notnull.t".ToIdentifier).Constraints.Select(Function(c) c.ConstraintName))
    End Sub

    <Fact>
    Public Sub ViewsDroppedTogetherGoBeforeTheViewsTheyRead()
        Dim ds = Source()
        ' b reads a, and a reads t, so the views depend on each other as well as on the table.
        Scalar("DROP SCHEMA IF EXISTS explorer_views CASCADE; CREATE SCHEMA explorer_views;
                CREATE TABLE explorer_views.t (id integer); CREATE VIEW explorer_views.a AS SELECT id FROM explorer_views.t;
                CREATE VIEW explorer_views.b AS SELECT id FROM explorer_views.a; SELECT 1")
        ' Both views are dropped in one action, which must drop b before a because b reads a.
        ds.NewEngineContext.Execute(New DropMultipleTablesAction(ds.GetTablesInfo("SchemaName='explorer_views'")))
        Assert.Empty(ds.GetTablesInfo("SchemaName='explorer_views'"))
    End Sub

    <Fact>
    Public Sub AFunctionTakingAnArrayIsDropped()
        Dim ds = Source()
        ' The parameter is an array, integer[], and its brackets are part of the signature the
        ' drop must name.
        Scalar("DROP SCHEMA IF EXISTS explorer_array CASCADE; CREATE SCHEMA explorer_array;
                CREATE FUNCTION explorer_array.f(x integer[]) RETURNS integer AS 'SELECT 1' LANGUAGE sql; SELECT 1")
        ds.NewEngineContext.Execute(New DropMultipleRoutinesAction(ds.GetRoutinesInfo("SchemaName='explorer_array'")))
        Assert.Empty(ds.GetRoutinesInfo("SchemaName='explorer_array'"))
    End Sub

End Class
