Imports System.IO
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' EXPORT DATASET, BULK DATASET and the jobs holding them, as users run them on the database of the ODBC tests.
''' </summary>
<Collection("ODBC database")>
Public Class ExportDatasetProbeTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub TheTablesOfAWholeDatabaseLeaveOutTheSystemSchemas()
        Dim tables = Source().GetTablesInfo()
        Assert.Contains(tables, Function(t) t.FullTableName = "[odbc_jobs].[clientes]")
        Assert.DoesNotContain(tables, Function(t) t.SchemaName = "information_schema" OrElse t.SchemaName = "pg_catalog")
    End Sub

End Class
