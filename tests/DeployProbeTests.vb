Imports ValmeZo
Imports Sydadex.Sql
Imports Sydadex.Etl

''' <summary>
''' Deploys of catalogs and projects tried as their users run them, on the PostgreSQL test database.
''' </summary>
<Collection("ODBC database")>
Public Class DeployProbeTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub ACatalogTableWithATwoColumnKeyDeploysOnAnAnsiSource()
        Scalar("DROP SCHEMA IF EXISTS deploy_pk CASCADE; CREATE SCHEMA deploy_pk; SELECT 1")
        Dim lines As New CommonTable("deploy_pk", "lines") With {.PkColumns = {"order_id", "line_no"}}
        lines.TableColumns = {New CommonTableColumn With {.Name = "order_id", .DataType = "int", .Table = lines},
                              New CommonTableColumn With {.Name = "line_no", .DataType = "int", .Table = lines}}
        Dim deploy As New DeployCatalogAction(New CommonCatalog With {.DataSource = Source(), .Dialect = SqlDialect.Ansi,
            .Tables = New List(Of ITable) From {lines}}, Source())
        Engine().Execute(deploy)
        Assert.Equal(ActionStatus.Correct, deploy.Status)
        ' string_agg ordered by ordinal_position lists the key's columns in their position within
        ' the key. 'order_id line_no' therefore checks both that both columns belong to the key
        ' and their order.
        Assert.Equal("order_id line_no", CStr(Scalar("SELECT string_agg(column_name, ' ' ORDER BY ordinal_position) FROM information_schema.key_column_usage" &
            " WHERE table_schema = 'deploy_pk' AND table_name = 'lines'")))
    End Sub

End Class
