Imports ValmeZo
Imports Sydadex.Sql
Imports Sydadex.Etl

''' <summary>
''' Deploys on an Ansi source (PostgreSQL through ODBC), a project without strategies file, and the
''' T-SQL the same steps write for SQL Server, read as text.
''' </summary>
Partial Public Class DeployTests

    <Fact>
    Public Sub AProjectWithAnIndexAndAYamlHeaderDeploysOnAnAnsiSource()
        ' Recreating the schema with CASCADE removes whatever an earlier run left, so each run
        ' starts from an empty deploy_ansi. The table script opens with a YAML header between ---
        ' lines, and the test expects the deploy to end Correct with the index created as well.
        Scalar("DROP SCHEMA IF EXISTS deploy_ansi CASCADE; CREATE SCHEMA deploy_ansi; SELECT 1")
        Dim p = NewProject(Source(), New Dictionary(Of String, String) From {
            {"Tables/Regions.sql", "---" & vbLf & "title: Region's table" & vbLf & "---" & vbLf &
                "CREATE TABLE deploy_ansi.Regions (Id int PRIMARY KEY, Name varchar(50));" & vbLf &
                "CREATE INDEX IF NOT EXISTS IX_Regions_Name ON deploy_ansi.Regions (Name);"}})

        Dim deploy As New DeployProjectAction(p)
        p.CreateEngineContext().Execute(deploy)

        Assert.Equal(ActionStatus.Correct, deploy.Status)
        ' PostgreSQL folds unquoted identifiers to lower case, so the index written as
        ' IX_Regions_Name is looked up in pg_indexes as ix_regions_name.
        Assert.Equal(1L, CLng(Scalar("SELECT count(*) FROM pg_indexes WHERE schemaname = 'deploy_ansi' AND indexname = 'ix_regions_name'")))
    End Sub

    ''' <summary>
    ''' Each case writes BUSINESS KEY three times: after Nombre as a real clause, inside the Memo
    ''' default string, and inside a quoted column name. Only the first may turn into a constraint.
    ''' The third case ends the last column with a line comment, so the closing parenthesis falls on
    ''' the next line.
    ''' </summary>
    <Theory>
    <InlineData("CREATE TABLE IF NOT EXISTS", "")>
    <InlineData("CREATE OR ALTER TABLE", "")>
    <InlineData("CREATE TABLE IF NOT EXISTS", " -- the last column" & vbLf)>
    Public Sub ATableWithABusinessKeyWrittenUnquotedDeploysTwiceKeepingTheWordsInItsQuotedText(create As String, lastLineEnd As String)
        Scalar("DROP SCHEMA IF EXISTS deploy_bk CASCADE; CREATE SCHEMA deploy_bk; SELECT 1")
        Dim p = NewProject(Source(), New Dictionary(Of String, String) From {
            {"Tables/Clientes.sql", create & " deploy_bk.Clientes (Id int PRIMARY KEY, Nombre varchar(20) BUSINESS KEY, " &
                "Memo varchar(40) NULL DEFAULT 'the BUSINESS KEY of it', ""Has BUSINESS KEY"" int NULL" & lastLineEnd & ");"}})
        ' The second deploy runs over a table that already exists, so it checks that re-running
        ' the same script still ends Correct.
        For Each time In {1, 2}
            Dim deploy As New DeployProjectAction(p)
            p.CreateEngineContext().Execute(deploy)
            Assert.Equal(ActionStatus.Correct, deploy.Status)
        Next
        ' Only the Nombre column must belong to the constraint named exactly BK_Clientes.
        Assert.Equal("nombre", CStr(Scalar("SELECT column_name FROM information_schema.constraint_column_usage " &
                                           "WHERE table_schema = 'deploy_bk' AND constraint_name = 'BK_Clientes'")))
        ' Worked example: the columns in order give id, nombre, memo plus its default, then the
        ' quoted column, which keeps its case and spaces. Id and Nombre have no default, so
        ' coalesce adds nothing for them. The default comes back in PostgreSQL's form, 'the
        ' BUSINESS KEY of it'::character varying, with the words intact.
        Assert.Equal("id nombre memo 'the BUSINESS KEY of it'::character varying Has BUSINESS KEY",
                     CStr(Scalar("SELECT string_agg(column_name || coalesce(' ' || column_default, ''), ' ' ORDER BY ordinal_position) " &
                                 "FROM information_schema.columns WHERE table_schema = 'deploy_bk' AND table_name = 'clientes'")))
    End Sub

    <Fact>
    Public Sub TheColumnAdditionsOfCreateOrAlterTableDropOnlyTheWordsBusinessKeyInTSql()
        Dim create = "CREATE OR ALTER TABLE dwh.T (Id int PRIMARY KEY, Code int BUSINESS KEY NOT NULL, Label varchar(30) DEFAULT 'a BUSINESS KEY')"
        ' The first statement from Transpile is skipped. Each later one adds a column only when
        ' COL_LENGTH finds it missing, and Id gets no ADD statement. Code loses just the words
        ' BUSINESS KEY and keeps NOT NULL, while the same words in Label's default string stay.
        Assert.Equal({"IF COL_LENGTH(N'[dwh].[T]', N'Code') IS NULL ALTER TABLE dwh.T ADD Code int NOT NULL",
                      "IF COL_LENGTH(N'[dwh].[T]', N'Label') IS NULL ALTER TABLE dwh.T ADD Label varchar(30) DEFAULT 'a BUSINESS KEY'"},
                     create.Transpile().Skip(1))
    End Sub

    <Fact>
    Public Sub ACatalogWithATableAnIndexAndAViewDeploysAgainWithOneMoreColumn()
        Scalar("DROP SCHEMA IF EXISTS deploy_catalog CASCADE; CREATE SCHEMA deploy_catalog; SELECT 1")
        Dim table As New CommonTable("deploy_catalog", "Regions") With {.PkColumns = {"Id"},
            .Indexes = {New TableIndex With {.Name = "IX_Regions_Name", .Column = "Name", .ColumnsCount = 1}}}
        Dim view As New CommonTable("deploy_catalog", "RegionNames") With {.IsView = True,
            .SydadexSqlView = "SELECT Name FROM deploy_catalog.Regions".ToSydadexConsulta}
        Dim columns As New List(Of ITableColumn) From {
            New CommonTableColumn With {.Name = "Id", .DataType = "int", .Table = table},
            New CommonTableColumn With {.Name = "Name", .DataType = "varchar(50)", .IsNullable = True, .Table = table}}
        ' On the first pass extra is Nothing, so only Id and Name are deployed; the second pass
        ' adds City. The final checks expect id name city, plus one index and one view.
        For Each extra In {Nothing, New CommonTableColumn With {.Name = "City", .DataType = "varchar(50)", .IsNullable = True, .Table = table}}
            If extra IsNot Nothing Then columns.Add(extra)
            ' TableColumns is reassigned on each pass because ToArray copies the list, so the
            ' earlier array would not include City.
            table.TableColumns = columns.ToArray
            Dim deploy As New DeployCatalogAction(New CommonCatalog With {.DataSource = Source(), .Dialect = SqlDialect.Ansi,
                .Tables = New List(Of ITable) From {table, view}}, Source())
            Engine().Execute(deploy)
            Assert.Equal(ActionStatus.Correct, deploy.Status)
        Next
        Assert.Equal("id name city", CStr(Scalar("SELECT string_agg(column_name, ' ' ORDER BY ordinal_position) FROM information_schema.columns " &
                                                 "WHERE table_schema = 'deploy_catalog' AND table_name = 'regions'")))
        Assert.Equal(1L, CLng(Scalar("SELECT count(*) FROM pg_indexes WHERE schemaname = 'deploy_catalog' AND indexname = 'ix_regions_name'")))
        Assert.Equal(1L, CLng(Scalar("SELECT count(*) FROM information_schema.views WHERE table_schema = 'deploy_catalog' AND table_name = 'regionnames'")))
    End Sub

    <Fact>
    Public Sub FlowDeployWithoutStrategiesFileReplacesTheActiveEnvironmentsVariables()
        Dim p = NewProject(New DatasourceSqlServer With {.Server = "localhost", .DatabaseName = "Deploy"}, New Dictionary(Of String, String) From {
            {"Procedures/LoadOrders.sql", "CREATE PROCEDURE $(Schema).LoadOrders AS" & vbLf & "SELECT '$(Schema)' AS Env;"}}, strategies:=False)
        p.EntornoActivo.Variables.Add(New Replacement("$(Schema)", "etl"))

        ' Assert.Single requires exactly one sub-action. Its Instruction is read late-bound
        ' through CObj and turned into SQL for the check.
        Dim deployed = Assert.Single(New DeployProceduresAction(p, New Workflow(WorkflowType.Paquete) With {.ProcedureName = "etl.LoadOrders"}).SubActions)
        Assert.Contains("SELECT 'etl' AS Env", New SydadexSqlExecutionRequest(CType(CObj(deployed).Instruction, IStatement), p.EngineContext).SQL)
    End Sub

    <Fact>
    Public Sub CatalogIndexAndViewStepsWriteSqlServersForms()
        Dim unreachable As New DatasourceGeneric With {.Name = "unreachable", .ConnectionString = "Driver={No such driver}",
            .Dialect = SqlDialect.SqlServer2000}
        Dim table As New CommonTable("dwh", "Regions")
        Dim view As New CommonTable("dwh", "RegionNames") With {.IsView = True, .SydadexSqlView = "SELECT Name FROM dwh.Regions".ToSydadexConsulta}
        Dim steps As New List(Of DeployCatalogStepAction) From {
            New DeployCatalogTableIndex(table, New TableIndex With {.Name = "IX_Name", .Column = "Name", .ColumnsCount = 1}), New DeployCatalogViewAction(view)}
        For Each [step] In steps
            Assert.ThrowsAny(Of Exception)(Sub() unreachable.NewEngineContext().Execute([step]))
        Next
        Assert.Equal({"IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'IX_Name' AND object_id = OBJECT_ID(N'[dwh].[Regions]'))" & vbLf &
                      "CREATE INDEX IX_Name ON dwh.Regions(Name)",
                      "CREATE OR ALTER VIEW dwh.RegionNames AS" & vbLf & "SELECT Name FROM dwh.Regions"},
                     steps.Select(Function(s) Assert.Single(s.SydadexSqlRequests).SQL.Replace(vbCrLf, vbLf)))
    End Sub

End Class
