Imports System.Data
Imports System.Data.Odbc
Imports System.IO
Imports Sydadex.Sql
Imports ValmeZo
Imports ValmeZo.Language

''' <summary>
''' The database of the ODBC tests: PostgreSQL through unixODBC and its ODBC driver, on the server that
''' .ci/run starts on 127.0.0.1 (port 55432), or the one the SYDADEX_ODBC_CONNECTION connection string names.
''' The engine reaches it through a data source whose DataProvider is ODBC.
''' </summary>
Public MustInherit Class OdbcDatabaseTests

    ''' <summary>
    ''' If with two arguments uses the environment variable whenever it is set and falls back to the
    ''' local server only when it is Nothing.
    ''' </summary>
    Protected Shared ReadOnly ConnectionString As String = If(Environment.GetEnvironmentVariable("SYDADEX_ODBC_CONNECTION"),
        "Driver={PostgreSQL Unicode};Server=127.0.0.1;Port=55432;Database=sydadex;Uid=postgres;")

    ''' <summary>
    ''' Lazy runs Prepare once per process, at the first read of Value, even when tests call it from
    ''' several threads. If Prepare throws, Lazy keeps that exception and rethrows it on each later
    ''' read.
    ''' </summary>
    Private Shared ReadOnly Prepared As New Lazy(Of Boolean)(AddressOf Prepare)

    ''' <summary>
    ''' The tables odbc_jobs.clientes (3 rows), pedidos (3 rows, a foreign key to clientes) and notas (empty), and the
    ''' bulk target odbc_bulk.clientes (1 row), made anew once a run.
    ''' </summary>
    Protected Shared Function Source() As DatasourceGeneric
        ' Only Source reads Prepared. Engine goes through Source, while Scalar opens its own
        ' connection without it.
        Assert.True(Prepared.Value)
        ' Each call returns a new data source object. The Ansi dialect decides how the engine
        ' writes statements for it.
        Return New DatasourceGeneric With {.Name = "odbc", .ConnectionString = ConnectionString, .Dialect = SqlDialect.Ansi}
    End Function

    ''' <summary>An engine on the source: its statements are written for the source's dialect.</summary>
    Protected Shared Function Engine() As EngineContext
        ' The engine comes from the source, so what it runs reaches the ODBC database and is
        ' written in the source's dialect.
        Return Source().NewEngineContext()
    End Function

    ''' <summary>Runs SQL straight through ODBC, beside the engine, and gives the first cell.</summary>
    Protected Shared Function Scalar(sql As String) As Object
        ' Each call opens its own connection, apart from any engine, so checks read the database
        ' directly. Using closes the connection and command even when the SQL fails.
        Using conn As New OdbcConnection(ConnectionString)
            conn.Open()
            Using cmd As New OdbcCommand(sql, conn)
                ' ExecuteScalar gives the first cell of the result. Callers that run DDL end their
                ' batch with SELECT 1 so there is a cell to return.
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Drops every schema the tests write to, with CASCADE, and rebuilds the fixed rows. Each run
    ''' starts from the same data whatever earlier runs left.
    ''' </summary>
    Private Shared Function Prepare() As Boolean
        ' Seed data: clientes 1 Ana Madrid, 2 Luis Sevilla, 3 Eva with no city; orders 10 and 11
        ' for client 1, order 12 for client 3; notas empty; one row in odbc_bulk.clientes.
        ' odbc_code is only dropped here, since the execute tests create it.
        Scalar("DROP SCHEMA IF EXISTS odbc_jobs CASCADE; DROP SCHEMA IF EXISTS odbc_bulk CASCADE; DROP SCHEMA IF EXISTS odbc_code CASCADE;
                CREATE SCHEMA odbc_jobs;
                CREATE TABLE odbc_jobs.clientes (id integer PRIMARY KEY, nombre varchar(50) NOT NULL, ciudad varchar(50));
                CREATE TABLE odbc_jobs.pedidos (id integer PRIMARY KEY, cliente integer CONSTRAINT fk_pedidos_clientes REFERENCES odbc_jobs.clientes (id), importe numeric(10,2));
                CREATE TABLE odbc_jobs.notas (id integer, texto varchar(100));
                INSERT INTO odbc_jobs.clientes VALUES (1, 'Ana', 'Madrid'), (2, 'Luis', 'Sevilla'), (3, 'Eva', NULL);
                INSERT INTO odbc_jobs.pedidos VALUES (10, 1, 25.50), (11, 1, 4.25), (12, 3, 100);
                CREATE SCHEMA odbc_bulk;
                CREATE TABLE odbc_bulk.clientes (id integer, nombre varchar(50), ciudad varchar(50));
                INSERT INTO odbc_bulk.clientes VALUES (99, 'stale', NULL);
                SELECT 1")
        ' The value only serves Lazy; a failure surfaces as the exception from Scalar, not as
        ' False.
        Return True
    End Function

    ''' <summary>
    ''' Names a driver the tests expect to be missing, so any use fails on opening the connection
    ''' and the error text carries that name.
    ''' </summary>
    Protected Shared Function BadSource() As DatasourceGeneric
        Return New DatasourceGeneric With {.ConnectionString = "Driver={No Such ODBC Driver};Server=127.0.0.1", .Dialect = SqlDialect.Ansi}
    End Function

End Class

<Collection("ODBC database")>
Public Class OdbcQueryTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub ExecuteQueryReadsRowsIntoADataTable()
        Dim ds = Source()
        ' Source sets no provider, so this checks that the data source arrives at ODBC from what
        ' it is given.
        Assert.Equal(DataProviders.ODBC, ds.DataProvider)
        Dim dt = ds.ExecuteQuery("SELECT id, nombre FROM odbc_jobs.clientes ORDER BY id")
        ' ORDER BY id fixes the order Ana, Luis, Eva.
        Assert.Equal({"Ana", "Luis", "Eva"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("nombre"))))
    End Sub

    <Fact>
    Public Sub AQueryWithARowLimitNamesEachRepeatedColumnAfterItsPosition()
        Dim eng = Engine()
        ' With MaxRows set, the query takes the row-limited path. There the second id and second
        ' nombre become column_3 and column_4, named after their 1-based position, while the first
        ' ones keep their names.
        eng.MaxRows = 1
        Dim dt = "SELECT c.id, c.nombre, p.id, p.cliente AS nombre FROM odbc_jobs.clientes c JOIN odbc_jobs.pedidos p ON p.cliente = c.id".ExecuteQuery(eng)
        Assert.Equal({"id", "nombre", "column_3", "column_4"}, dt.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
    End Sub

    <Fact>
    Public Sub ReadTableNamesTheTableAfterItsLastPart()
        ' From the two-part name odbc_jobs.pedidos the table takes the last part, pedidos, and
        ' holds the three seeded orders.
        Dim dt = Source().ReadTable("odbc_jobs.pedidos")
        Assert.Equal("pedidos", dt.TableName)
        Assert.Equal(3, dt.Rows.Count)
    End Sub

    <Fact>
    Public Sub GetSelectDataActionReadsThroughTheCatalogAndLogsTheRows()
        Dim catalog As New CommonCatalog With {.DataSource = Source(), .Dialect = SqlDialect.Ansi, .LocalAuthenticationMode = SydadexAuthenticationMode.None}
        ' TOP is not PostgreSQL syntax, so the two rows come back only if the catalog rewrites the
        ' query for its Ansi dialect. Madrid and Sevilla are the only non-null cities, in sorted
        ' order.
        Dim action As New GetSelectDataAction(catalog, "SELECT TOP 2 ciudad FROM odbc_jobs.clientes WHERE ciudad IS NOT NULL ORDER BY ciudad")
        Engine().Execute(action)
        Assert.Equal(ActionStatus.Correct, action.Status)
        Assert.Equal({"Madrid", "Sevilla"}, action.Data.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))
        ' The rows-read message carries the count of rows the action returned, 2 here.
        Assert.Contains(action.Logger.Messages, Function(m) m.Text = String.Format(Literals.ParameterRowsRead, 2))
    End Sub

    <Fact>
    Public Sub TestConnectionTellsAGoodSourceFromABadConnectionString()
        ' TestConnection reports a bad source as a result of type Error with the driver name in
        ' its message, instead of throwing.
        Assert.Equal(ExecutionResultType.Correct, Source().TestConnection().ResultType)
        Dim bad = BadSource().TestConnection()
        Assert.Equal(ExecutionResultType.Error, bad.ResultType)
        Assert.Contains("No Such ODBC Driver", bad.Message)
    End Sub

    <Fact>
    Public Sub BadConnectionStringOrMissingTableRaiseTheDriverError()
        ' Outside TestConnection the same failure reaches the caller as the driver's own
        ' OdbcException.
        Dim noDriver = Assert.Throws(Of OdbcException)(Function() BadSource().ExecuteQuery("SELECT 1"))
        Assert.Contains("No Such ODBC Driver", noDriver.Message)
        Dim noTable = Assert.Throws(Of OdbcException)(Function() Source().ReadTable("odbc_jobs.no_such_table"))
        Assert.Contains("no_such_table", noTable.Message)
    End Sub

End Class

<Collection("ODBC database")>
Public Class OdbcMetadataTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub TablesAndColumnsAreReadFromTheInformationSchema()
        Dim ds = Source()
        ' The filter is a text condition on SchemaName. Tables come back in no fixed order, so the
        ' names are sorted before comparing.
        Dim tables = ds.GetTablesInfo("SchemaName='odbc_jobs'")
        Assert.Equal({"clientes", "notas", "pedidos"}, tables.Select(Function(t) t.TableName).OrderBy(Function(n) n))
        Assert.True(ds.ExistsTable("odbc_jobs.clientes"))
        Assert.False(ds.ExistsTable("odbc_jobs.no_such_table"))
        Dim columns = ds.GetColumnsInfo("SchemaName='odbc_jobs' AND TableName='clientes'")
        ' Columns are compared in their definition order, unsorted.
        Assert.Equal({"id", "nombre", "ciudad"}, columns.Select(Function(c) c.ColumnName))
    End Sub

    <Fact>
    Public Sub ForeignKeysAreReadAndIndexesAreNotOfferedOutsideSqlServer()
        Dim ds = Source()
        ' The only foreign key in odbc_jobs is the one Prepare declares on pedidos.cliente.
        Dim fk = Assert.Single(ds.GetForeignKeysInfo("SchemaName='odbc_jobs'"))
        Assert.Equal("fk_pedidos_clientes", fk.ForeignKeyName)
        Assert.Equal("clientes", fk.ReferencedTableName)
        ' This source has no SQL for the index view, so GetIndexesInfo gives an empty result
        ' rather than failing.
        Assert.Null(ds.SelectSql(CronoViewName.Indexes))
        Assert.Empty(ds.GetIndexesInfo())
    End Sub

    <Fact>
    Public Sub MetadataOfABadConnectionIsAStructureQueryError()
        ' Metadata reads wrap the driver error: a CronoException with a fixed message and the
        ' OdbcException as its inner exception.
        Dim ex = Assert.Throws(Of Global.Crono.Sql.CronoException)(Function() BadSource().GetTablesInfo())
        Assert.Equal(Literals.AProblemOccurredWhileQueryingTheDatabaseStructure, ex.Message)
        Assert.IsType(Of OdbcException)(ex.InnerException)
    End Sub

End Class

<Collection("ODBC database")>
Public Class OdbcExportTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub CsvActionWritesTheQueryRows()
        Dim file = Path.Combine(Path.GetTempPath(), $"clientes-{Guid.NewGuid():N}.csv")
        ' The parsed instruction is cast to IQueryStatement, which a SELECT parses to.
        Dim action As New CsvAction With {.FileName = New FileInfo(file), .Separator = ";"c,
            .Query = CType("SELECT id, nombre FROM odbc_jobs.clientes ORDER BY id".ToInstruction, IQueryStatement)}
        Engine().Execute(action)
        ' Blank lines are dropped first; the header plus three rows makes four lines, with Eva, id
        ' 3, last.
        Dim lines = IO.File.ReadAllLines(file).Where(Function(l) l.Length > 0).ToList
        IO.File.Delete(file)
        Assert.Equal(ActionStatus.Correct, action.Status)
        Assert.Equal(4, lines.Count)
        Assert.Contains("3;Eva", lines(3))
        Assert.Contains(action.Logger.Messages, Function(m) m.Text = String.Format(Literals.ExportFinishedParenthesesParameterRows, 3))
    End Sub

    <Fact>
    Public Sub ExportDatasetActionSavesTheChosenTablesToAFile()
        Dim file As New FileInfo(Path.Combine(Path.GetTempPath(), $"odbc-{Guid.NewGuid():N}.ds"))
        ' Tables are named in brackets. Below, the dataset's table names are parsed with
        ' ToIdentifier so the bare names can be compared.
        Dim action As New ExportDataSetAction With {.Output = file, .IncludeTables = {"[odbc_jobs].[clientes]", "[odbc_jobs].[pedidos]"}}
        Engine().Execute(action)
        Dim data = file.ReadDataset()
        file.Delete()
        Assert.Equal(ActionStatus.Correct, action.Status)
        ' ToDictionary throws if two tables share a bare name.
        Dim tables = data.Tables.Cast(Of DataTable).ToDictionary(Function(t) t.TableName.ToIdentifier.Name)
        Assert.Equal({"clientes", "pedidos"}, tables.Keys.OrderBy(Function(n) n))
        Assert.Equal(3, tables("pedidos").Rows.Count)
    End Sub

End Class

<Collection("ODBC database")>
Public Class OdbcExecuteTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub ExecuteSqlCodeActionRunsEachStatementWithItsLog()
        Dim eng = Engine()
        ' Three statements give three called actions, and the two-row INSERT logs 2 records
        ' affected. IF NOT EXISTS lets a second run in the same process pass, since Prepare drops
        ' odbc_code only once.
        Dim action As New ExecuteSqlCodeAction With {.Code = "CREATE SCHEMA IF NOT EXISTS odbc_code;
CREATE TABLE IF NOT EXISTS odbc_code.t (id integer);
INSERT INTO odbc_code.t (id) VALUES (1), (2);".ToInstructions.Cast(Of IStatement).ToList}
        eng.Execute(action)
        Assert.Equal(ActionStatus.Correct, action.Status)
        Assert.Equal(3, action.CalledActions.Count)
        Assert.Contains(String.Format(Literals.ParameterRecordsAffected, 2), eng.Log)
        ' Counting through Scalar shows the rows are in the database, not only in the log.
        Assert.Equal(2L, Convert.ToInt64(Scalar("SELECT count(*) FROM odbc_code.t")))
    End Sub

    <Fact>
    Public Sub ExecuteStatementsActionRunsEachStatement()
        Dim eng = Engine()
        ' The insert and the delete each touch one row and leave notas empty again, as the bulk
        ' skip test expects it.
        Dim action As New ExecuteStatementsAction("INSERT INTO odbc_jobs.notas (id, texto) VALUES (200, 'dos');
DELETE FROM odbc_jobs.notas WHERE id = 200;".ToInstructions.Cast(Of IStatement).ToList)
        eng.Execute(action)
        Assert.Equal(ActionStatus.Correct, action.Status)
        Assert.All(action.CalledActions, Sub(a) Assert.Equal(ActionStatus.Correct, a.Status))
        ' Splitting on the one-record text gives one more piece than there are matches, hence
        ' minus 1: two statements, two matches.
        Assert.Equal(2, eng.Log.Split(String.Format(Literals.ParameterRecordsAffected, 1)).Length - 1)
    End Sub

    <Fact>
    Public Sub ExecuteNonQueryActionLogsTheRecordsAffected()
        Dim eng = Engine()
        ' Setting ciudad to itself changes no value but still counts the two rows with a city.
        Dim action As New ExecuteNonQueryAction("UPDATE odbc_jobs.clientes SET ciudad = ciudad WHERE ciudad IS NOT NULL")
        eng.Execute(action)
        Assert.Equal(ActionStatus.Correct, action.Status)
        Assert.Contains(action.Logger.Messages, Function(m) m.Text = String.Format(Literals.ParameterRecordsAffected, 2))
    End Sub

    <Fact>
    Public Sub AMissingTableStopsTheActionWithTheDriverError()
        Dim eng = Engine()
        Dim action As New ExecuteNonQueryAction("DELETE FROM odbc_jobs.no_such_table")
        ' The driver's exception leaves Execute unwrapped, and the same instance is kept on the
        ' action and its message logged.
        Dim ex = Assert.Throws(Of OdbcException)(Sub() eng.Execute(action))
        Assert.Equal(ActionStatus.Error, action.Status)
        Assert.Same(ex, action.Exception)
        Assert.Contains(action.Logger.Messages, Function(m) m.Text = ex.Message)
    End Sub

End Class

<Collection("ODBC database")>
Public Class OdbcBulkTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub BulkOdbcSkipsAnEmptySourceTable()
        ' notas is seeded empty, so with SkipEmptyTables the load logs the skip and ends Correct.
        Dim action As New BulkOdbcDatabaseAction With {.ConnectionString = ConnectionString, .TargetConnection = Source(),
            .TargetSchema = "odbc_bulk", .Tables = {"odbc_jobs.notas"}, .SkipEmptyTables = True}
        Engine().Execute(action)
        Assert.Equal(ActionStatus.Correct, action.Status)
        Assert.Contains(action.AllLogMessages, Function(m) m.Text = String.Format(Literals.TheTableParameterBetweenQuotesNotHaveRecordsBulkIsOmited, "odbc_jobs.notas"))
    End Sub

    <Fact>
    Public Sub BulkOdbcCleansTheTargetAndStopsAtTheSqlServerCopy()
        ' The rows are written with SqlBulkCopy, which takes SQL Server targets only: on this target the
        ' schema and the clean step run, and the copy refuses the ODBC connection string.
        Dim action As New BulkOdbcDatabaseAction With {.ConnectionString = ConnectionString, .TargetConnection = Source(),
            .TargetSchema = "odbc_bulk", .Tables = {"odbc_jobs.clientes"}, .CleanMode = CleanTableMode.Delete, .CreateIfNotExists = False}
        ' The copy throws ArgumentException on the ODBC connection string. The exception is kept
        ' on the inner BulkOdbcTableAction, and the outer action ends in Error.
        Dim ex = Assert.Throws(Of ArgumentException)(Sub() Engine().Execute(action))
        Assert.Equal(ActionStatus.Error, action.Status)
        Assert.Same(ex, action.AllActions.OfType(Of BulkOdbcTableAction).Single.Exception)
        Assert.Contains("SqlBulkCopy", ex.StackTrace)
        ' Prepare put one row in odbc_bulk.clientes, so zero rows shows the Delete clean ran
        ' before the copy failed.
        Assert.Equal(0L, Convert.ToInt64(Scalar("SELECT count(*) FROM odbc_bulk.clientes")))
    End Sub

    <Fact>
    Public Sub TheTargetTableIsWrittenFromTheOdbcReaderAsTSql()
        ' Using disposes the reader, the command and the connection, in that order.
        Using conn = Source().CreateDbConnection(), cmd = conn.CreateDbCommand("SELECT * FROM odbc_jobs.clientes"), reader = cmd.ExecuteReader()
            ' The CREATE TABLE is T-SQL built from the reader's schema: bracketed names, int for
            ' integer, nvarchar(50) for varchar(50), NOT NULL for the primary key id and NULL for
            ' ciudad.
            Dim sql = CreateTableBuilder.GetCreateTable(reader, "odbc.clientes".ToIdentifier)
            Assert.Contains("CREATE TABLE [odbc].[clientes] (", sql)
            Assert.Contains("[id] int NOT NULL", sql)
            Assert.Contains("[ciudad] nvarchar(50) NULL", sql)
        End Using
    End Sub

End Class
