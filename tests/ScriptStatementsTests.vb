Imports System.IO
Imports ValmeZo
Imports Sydadex.Sql
Imports Sydadex.Etl

''' <summary>
''' Statements that the program writes and sends itself, through the action or the project that
''' sends them. The SQL Server ones go to a source no driver opens: the action stops at the
''' request it sends, and the request gives the T-SQL it carries.
''' </summary>
Public Class ScriptStatementsTests
    Implements IDisposable

    Private ReadOnly Projects As New TestProjects

    ''' <summary>
    ''' No ODBC driver has this name, so each action fails when it connects; the SqlServer2000
    ''' dialect makes the requests it has built T-SQL.
    ''' </summary>
    Private Shared Function Unreachable() As DatasourceGeneric
        Return New DatasourceGeneric With {.Name = "unreachable", .ConnectionString = "Driver={No such driver}", .Dialect = SqlDialect.SqlServer2000}
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Projects.Dispose()
    End Sub

    <Fact>
    Public Sub BackupSendsTheTextBetweenTheBackquotes()
        ' The folder comes from the test projects and is released with them.
        Dim dir = Projects.NewFolder()
        ' Without its own connection, a backup goes to the engine's.
        Dim all As New BackupAction With {.OutDirectory = dir, .ZipFiles = False}
        Dim backup As New BackupDatabaseAction(all, "Ventas")
        ' The failure is an OdbcException raised by the unreachable connection.
        Assert.IsType(Of Data.Odbc.OdbcException)(Assert.ThrowsAny(Of Exception)(Sub() Unreachable().NewEngineContext().Execute(backup)))
        ' The expected file name is built with the same helper, using today's date.
        Dim bak = BackupDatabaseAction.GetFilename(dir, "Ventas", Date.Today, "bak").FullName
        ' AllRequests is shared, so it is filtered by this test's own folder path to ignore
        ' requests from other tests.
        Dim request = Assert.Single(CronoSqlExecutionRequest.AllRequests, Function(r) r.CronoSql IsNot Nothing AndAlso r.CronoSql.Contains(dir.FullName))
        ' The backup path is quoted in single quotes, and the statement ends WITH INIT,CHECKSUM.
        Assert.Equal($"BACKUP DATABASE Ventas TO DISK='{bak}' WITH INIT,CHECKSUM", request.SQL)
        ' So the databases to back up are listed there too.
        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() Unreachable().NewEngineContext().Execute(all))
        ' The backup of all databases fails while it lists the databases, and it reports that with
        ' this literal message.
        Assert.Equal(ValmeZo.Language.Literals.AProblemOccurredWhileQueryingTheDatabaseStructure, ex.Message)
    End Sub

    <Fact>
    Public Sub DisconnectEveryoneKeepsWithRollbackImmediateInItsStatement()
        ' The action's own connection is also unreachable, so both routes fail.
        Dim action As New DisconnectEveryoneAction With {.Connection = Unreachable(), .DatabaseName = "Ventas"}
        Assert.ThrowsAny(Of Exception)(Sub() Unreachable().NewEngineContext().Execute(action))
        Dim request = Assert.Single(action.SydadexSqlRequests)
        ' One request carries both ALTERs, separated by a blank line: SINGLE_USER with rollback
        ' immediate, then MULTI_USER.
        Assert.Equal("ALTER DATABASE [Ventas] SET single_user with rollback immediate" & vbCrLf & vbCrLf &
                     "ALTER DATABASE [Ventas] SET MULTI_USER", request.SQL)
    End Sub

    <Fact>
    Public Sub CatalogTableDeploySendsCreateOrAlterAsOneStatement()
        Dim table As New CommonTable("dwh", "Clientes") With {.PkColumns = {"Id"}}
        table.TableColumns = {New CommonTableColumn With {.Name = "Id", .DataType = "int", .IsIdentity = True, .Table = table},
                              New CommonTableColumn With {.Name = "Nombre", .DataType = "nvarchar(50)", .IsNullable = True, .Table = table}}
        Dim action As New DeployCatalogTableAction(table)
        Assert.ThrowsAny(Of Exception)(Sub() Unreachable().NewEngineContext().Execute(action))
        Dim request = Assert.Single(action.SydadexSqlRequests)
        ' Id, the key, appears only in the CREATE; Nombre also gets an ADD guarded by COL_LENGTH,
        ' so an existing table that lacks it gains the column.
        Assert.Equal("IF OBJECT_ID(N'[dwh].[Clientes]', N'U') IS NULL" & vbLf & "CREATE TABLE dwh.Clientes(" & vbLf &
                     "  Id int IDENTITY(1,1) NOT NULL PRIMARY KEY," & vbLf & "  Nombre nvarchar(50)" & vbLf & ")" & vbLf & vbLf &
                     "IF COL_LENGTH(N'[dwh].[Clientes]', N'Nombre') IS NULL ALTER TABLE dwh.Clientes ADD Nombre nvarchar(50)", request.SQL.Replace(vbCrLf, vbLf))
    End Sub

    <Fact>
    Public Sub LoggerMakesNoTSql()
        Dim p = Projects.DefaultProject()
        ' The LOGGER and STRATEGY lines add no T-SQL, so only SELECT 1 is left.
        Assert.Equal({"SELECT 1"}, p.Transpile("LOGGER audit.Logs;" & vbLf & "SELECT 1;", True, Nothing))
        Assert.Equal({"SELECT 1"}, p.Transpile("STRATEGY Daily;" & vbLf & "SELECT 1;", True, Nothing))
    End Sub

    <Fact>
    Public Sub LoadsThatCannotBeWrittenAsTSqlAreErrorsOfTheirFile()
        ' Each file holds a LOAD that the test expects to be rejected when the project is read.
        Dim p = Projects.DefaultProject(New Dictionary(Of String, String) From {
            {"Procedures/dwh.LoadCustomers.sql", "CREATE PROCEDURE AS" & vbLf & "LOAD MERGE INTO dwh.Customers KEY (Id) FROM staging.Customers;"},
            {"Procedures/dwh.LoadRegions.sql", "CREATE PROCEDURE AS" & vbLf & "LOAD INSERT INTO dwh.Regions CREATE TABLE VALUES (1, 'Norte');"}})
        For Each fileName In {"dwh.LoadCustomers.sql", "dwh.LoadRegions.sql"}
            Dim file = p.SydadexFiles.Single(Function(f) f.FileInfo.Name = fileName)
            Assert.Empty(file.Instrucciones)
            ' A rejected file keeps no instructions and has an error that names the LOAD.
            Assert.True(file.HasErrors)
            Assert.Contains("LOAD", file.Error)
        Next
        ' Files with errors add nothing to the project's loads or tables.
        Assert.DoesNotContain(p.Loads, Function(l) l.Name = "[dwh].[Customers]" OrElse l.Name = "[dwh].[Regions]")
        Assert.DoesNotContain(p.Tablas, Function(t) t.Name = "[dwh].[Regions]")
    End Sub

End Class

''' <summary>The statements the program sends that PostgreSQL runs as well.</summary>
<Collection("ODBC database")>
Public Class OdbcScriptStatementsTests
    Inherits OdbcDatabaseTests

    Private Shared Function NewTable() As String
        ' Twelve hex characters of a GUID give each test its own table, so tests can share the
        ' odbc_script schema without clashing.
        Dim name = "t" & Guid.NewGuid().ToString("N").Substring(0, 12)
        Scalar($"CREATE SCHEMA IF NOT EXISTS odbc_script; CREATE TABLE odbc_script.{name} (id integer, codigo varchar(10)); SELECT 1")
        Return name
    End Function

    <Fact>
    Public Sub CreateTableIndexNamesTheIndexAfterItsTableAndColumn()
        Dim name = NewTable()
        Dim action As New CreateTableIndexAction($"odbc_script.{name}".ToIdentifier, "codigo", True)
        Engine().Execute(action)
        Assert.Equal(ActionStatus.Correct, action.Status)
        ' The index is named IX_, then the table, then the column.
        Assert.Equal($"IX_{name}_codigo", CStr(Scalar($"SELECT indexname FROM pg_indexes WHERE schemaname = 'odbc_script' AND tablename = '{name}'")))
    End Sub

    <Fact>
    Public Sub AScriptWithALoggerRunsItsOtherStatements()
        Dim name = NewTable()
        ' The LOGGER line is skipped, and the INSERT after it still runs.
        Dim script As New ExecuteTelviZoCodeAction("LOGGER audit.Logs;" & vbLf & $"INSERT INTO odbc_script.{name} (id, codigo) VALUES (1, 'a');", "Script", Nothing)
        Engine().Execute(script)
        Assert.Equal(ActionStatus.Correct, script.Status)
        Assert.Equal(1L, Convert.ToInt64(Scalar($"SELECT count(*) FROM odbc_script.{name}")))
    End Sub

    <Fact>
    Public Sub ExecuteFileRunsAScriptWithAYamlHeader()
        Dim name = NewTable()
        Dim file = New FileInfo(Path.Combine(Path.GetTempPath(), $"{name}.sql"))
        IO.File.WriteAllText(file.FullName, "---" & vbLf & "title: Carga" & vbLf & "---" & vbLf & vbLf &
                             $"INSERT INTO odbc_script.{name} (id, codigo) VALUES (1, 'a'), (2, 'b');")
        Dim action As New ExecuteFileAction With {.Name = file}
        Try
            Engine().Execute(action)
        Finally
            ' The temporary file is deleted even if Execute throws.
            file.Delete()
        End Try
        Assert.Equal(ActionStatus.Correct, action.Status)
        ' Both rows are inserted, so the YAML header was not sent as SQL.
        Assert.Equal(2L, Convert.ToInt64(Scalar($"SELECT count(*) FROM odbc_script.{name}")))
    End Sub

    <Fact>
    Public Sub CatalogTableDeployCreatesTheTableThenAddsTheColumnsItLacks()
        Scalar("CREATE SCHEMA IF NOT EXISTS odbc_script; SELECT 1")
        Dim name = "c" & Guid.NewGuid().ToString("N").Substring(0, 12)
        Dim table As New CommonTable("odbc_script", name) With {.PkColumns = {"Id"}}
        Dim columns As New List(Of CommonTableColumn) From {
            New CommonTableColumn With {.Name = "Id", .DataType = "int", .IsIdentity = True, .Table = table},
            New CommonTableColumn With {.Name = "Nombre", .DataType = "varchar(50)", .IsNullable = True, .Table = table}}
        ' The first pass deploys Id and Nombre; the second adds Ciudad to the list, so that deploy
        ' must alter the table that already exists.
        For Each extra In {Nothing, New CommonTableColumn With {.Name = "Ciudad", .DataType = "varchar(50)", .IsNullable = True, .Table = table}}
            If extra IsNot Nothing Then columns.Add(extra)
            table.TableColumns = columns.ToArray
            Dim action As New DeployCatalogTableAction(table)
            Engine().Execute(action)
            Assert.Equal(ActionStatus.Correct, action.Status)
        Next
        ' PostgreSQL folds unquoted names to lower case and reports varchar as character varying;
        ' ordering by ordinal_position shows that Ciudad was added last.
        Assert.Equal("id integer nombre character varying ciudad character varying", CStr(Scalar("SELECT string_agg(column_name || ' ' || data_type, ' ' ORDER BY ordinal_position) FROM information_schema.columns " &
                                                                                                 $"WHERE table_schema = 'odbc_script' AND table_name = '{name}'")))
    End Sub

End Class
