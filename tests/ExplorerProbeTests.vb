Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' What the database explorer offers on a PostgreSQL source read through ODBC (Ansi dialect): the
''' metadata of its tables and the scripts written from it.
''' </summary>
<Collection("ODBC database")>
Public Class ExplorerProbeTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub CreationScriptOfATableRunsOnPostgreSql()
        Dim ds = Source()
        ' The batch ends in SELECT 1, so Scalar has a single value to return.
        Scalar("DROP SCHEMA IF EXISTS explorer_probe CASCADE; CREATE SCHEMA explorer_probe;
                CREATE TABLE explorer_probe.t (id integer PRIMARY KEY, nombre varchar(40) NOT NULL,
                alta timestamp, activo boolean, importe double precision); SELECT 1")
        ' The script is written from metadata read off the live table, and the table is then
        ' dropped so that only the script can recreate it.
        Dim script = {ds.GetTableInfo("explorer_probe.t".ToIdentifier)}.CreateTablesSydadexSql
        Scalar("DROP TABLE explorer_probe.t; SELECT 1")
        ds.ExecuteNonQuery(script)
        ' The recreated columns carry PostgreSQL's own type names: varchar(40) reads as character
        ' varying(40), and timestamp as timestamp without time zone.
        Assert.Equal({"integer", "character varying(40)", "timestamp without time zone", "boolean", "double precision"},
                     ds.GetTableInfo("explorer_probe.t".ToIdentifier).Columns.Select(Function(c) c.FullSqlType))
    End Sub

    <Fact>
    Public Sub RoutinesOfPostgreSqlShowTheirParameters()
        Scalar("DROP SCHEMA IF EXISTS explorer_routines CASCADE; CREATE SCHEMA explorer_routines;
                CREATE PROCEDURE explorer_routines.p(a integer, b varchar) LANGUAGE sql AS 'SELECT 1';
                CREATE FUNCTION explorer_routines.f(x integer) RETURNS TABLE(a integer, b text) AS 'SELECT 1, ''a''' LANGUAGE sql; SELECT 1")
        ' The filter is a text condition on SchemaName.
        Dim routines = Source().GetRoutinesInfo("SchemaName='explorer_routines'")
        ' Each declaration gives the routine's kind, its bracketed name and its parameters with
        ' PostgreSQL type names; the function's returned columns are not part of it.
        Assert.Equal({"FUNCTION [explorer_routines].[f](x integer)", "PROCEDURE [explorer_routines].[p](a integer, b character varying)"},
                     routines.Select(Function(r) r.Declaration))
    End Sub

End Class
