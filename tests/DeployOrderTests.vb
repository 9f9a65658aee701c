Imports ValmeZo
Imports Sydadex.Sql
Imports Sydadex.Etl

''' <summary>
''' Deploys on an Ansi source (PostgreSQL through ODBC): a catalog's foreign key with or without a
''' delete rule.
''' </summary>
Partial Public Class DeployTests

    <Theory>
    <InlineData(Nothing, "NO ACTION")>
    <InlineData("CASCADE", "CASCADE")>
    Public Sub ACatalogForeignKeyDeploysWithItsDeleteRuleOrWithoutOne(rule As String, expected As String)
        Scalar("DROP SCHEMA IF EXISTS deploy_rule CASCADE; CREATE SCHEMA deploy_rule; SELECT 1")
        Dim regions As New CommonTable("deploy_rule", "regions") With {.PkColumns = {"id"}}
        regions.TableColumns = {New CommonTableColumn With {.Name = "id", .DataType = "int", .Table = regions}}
        Dim cities As New CommonTable("deploy_rule", "cities") With {.PkColumns = {"id"}, .ForeignKeys = {New ForeignKey With {
            .Name = "fk_cities_regions", .ColumnNames = {"region"}, .ReferencedTableName = "deploy_rule.regions", .ReferencedColumnNames = {"id"}, .DeleteRule = rule}}}
        cities.TableColumns = {New CommonTableColumn With {.Name = "id", .DataType = "int", .Table = cities},
                               New CommonTableColumn With {.Name = "region", .DataType = "int", .IsNullable = True, .Table = cities}}
        Dim deploy As New DeployCatalogAction(New CommonCatalog With {.DataSource = Source(), .Dialect = SqlDialect.Ansi, .Tables = New List(Of ITable) From {regions, cities}}, Source())
        Engine().Execute(deploy)
        Assert.Equal(ActionStatus.Correct, deploy.Status)
        Assert.Equal(expected, CStr(Scalar("SELECT delete_rule FROM information_schema.referential_constraints WHERE constraint_schema = 'deploy_rule'")))
    End Sub

End Class
