Imports ValmeZo
Imports Sydadex.Sql
Imports Sydadex.Etl

''' <summary>
''' Deploys on an Ansi source (PostgreSQL through ODBC): a catalog's foreign key with or without a
''' delete rule, and a project's views in the order their queries need.
''' </summary>
Partial Public Class DeployTests

    ''' <summary>
    ''' Runs once with no delete rule and once with CASCADE. PostgreSQL reports a key declared
    ''' without a rule as NO ACTION, so a null rule has to deploy as a plain foreign key.
    ''' </summary>
    <Theory>
    <InlineData(Nothing, "NO ACTION")>
    <InlineData("CASCADE", "CASCADE")>
    Public Sub ACatalogForeignKeyDeploysWithItsDeleteRuleOrWithoutOne(rule As String, expected As String)
        Scalar("DROP SCHEMA IF EXISTS deploy_rule CASCADE; CREATE SCHEMA deploy_rule; SELECT 1")
        Dim regions As New CommonTable("deploy_rule", "regions") With {.PkColumns = {"id"}}
        ' Each column's Table points back at its own table object, so the columns are set after
        ' the table exists.
        regions.TableColumns = {New CommonTableColumn With {.Name = "id", .DataType = "int", .Table = regions}}
        ' The referenced table is given as a schema-qualified name, and the key column 'region'
        ' matches the nullable column defined below.
        Dim cities As New CommonTable("deploy_rule", "cities") With {.PkColumns = {"id"}, .ForeignKeys = {New ForeignKey With {
            .Name = "fk_cities_regions", .ColumnNames = {"region"},
            .ReferencedTableName = "deploy_rule.regions", .ReferencedColumnNames = {"id"}, .DeleteRule = rule}}}
        cities.TableColumns = {New CommonTableColumn With {.Name = "id", .DataType = "int", .Table = cities},
                               New CommonTableColumn With {.Name = "region", .DataType = "int", .IsNullable = True,
                                                        .Table = cities}}
        ' Regions is listed before cities, so the referenced table is created before the key that
        ' points at it.
        Dim deploy As New DeployCatalogAction(New CommonCatalog With {.DataSource = Source(), .Dialect = SqlDialect.Ansi,
            .Tables = New List(Of ITable) From {regions, cities}}, Source())
        Engine().Execute(deploy)
        Assert.Equal(ActionStatus.Correct, deploy.Status)
        ' The fresh schema holds only this one referential constraint, so the single value read is
        ' its delete rule.
        Assert.Equal(expected, CStr(Scalar("SELECT delete_rule FROM information_schema.referential_constraints WHERE constraint_schema = 'deploy_rule'")))
    End Sub

    ''' <summary>
    ''' By file name, A_RegionCount comes before B_RegionNames, yet it reads RegionNames. The deploy
    ''' must therefore order views by what their queries read.
    ''' </summary>
    <Fact>
    Public Sub AViewReadingAViewOfALaterFileDeploysAfterIt()
        Scalar("DROP SCHEMA IF EXISTS deploy_order CASCADE; CREATE SCHEMA deploy_order; SELECT 1")
        ' NewProject builds a blank project on this source, deletes its scripts except
        ' Strategies.sql and writes these three files.
        Dim p = NewProject(Source(), New Dictionary(Of String, String) From {
            {"Tables/Regions.sql", "CREATE TABLE deploy_order.Regions (Id int PRIMARY KEY, Name varchar(50));"},
            {"Procedures/A_RegionCount.sql", "CREATE VIEW deploy_order.RegionCount AS SELECT count(*) AS N FROM deploy_order.RegionNames;"},
            {"Procedures/B_RegionNames.sql", "CREATE VIEW deploy_order.RegionNames AS SELECT Name FROM deploy_order.Regions;"}})

        Dim deploy As New DeployProjectAction(p)
        ' The deploy runs on the project's own engine context, the one built for its active
        ' environment.
        p.CreateEngineContext().Execute(deploy)

        Assert.Equal(ActionStatus.Correct, deploy.Status)
        ' Two views in the schema means both were created, whatever the order of their files.
        Assert.Equal(2L, CLng(Scalar("SELECT count(*) FROM information_schema.views WHERE table_schema = 'deploy_order'")))
    End Sub

End Class
