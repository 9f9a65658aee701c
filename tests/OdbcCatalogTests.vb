Imports System.IO
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' Jobs of catalogs over the PostgreSQL test database, tried as their users run them: the data types
''' of business items, and the catalog deploy of a table with a foreign key, run twice.
''' </summary>
<Collection("ODBC database")>
Public Class OdbcCatalogTests
    Inherits OdbcDatabaseTests


    <Fact>
    Public Sub BusinessItemsOfAnOdbcCatalogTakeTheTypeOfTheirColumn()
        Dim items = CatalogQueryTests.Catalog().AllBusinessItems.ToDictionary(Function(bi) bi.Name)
        Assert.Equal(GetType(Decimal), items("Importe").GetDataType)
        Assert.Equal(GetType(Date), items("Fecha").GetDataType)
    End Sub

    <Fact>
    Public Sub ACatalogWithAForeignKeyDeploysTwiceOnAnAnsiSource()
        Scalar("DROP SCHEMA IF EXISTS deploy_fk CASCADE; CREATE SCHEMA deploy_fk; SELECT 1")
        Dim clientes As New CommonTable("deploy_fk", "clientes") With {.PkColumns = {"id"}}
        clientes.TableColumns = {New CommonTableColumn With {.Name = "id", .DataType = "int", .Table = clientes}}
        Dim pedidos As New CommonTable("deploy_fk", "pedidos") With {.PkColumns = {"id"}, .ForeignKeys = {New ForeignKey With {
            .Name = "fk_pedidos_clientes", .ColumnNames = {"cliente"}, .ReferencedTableName = "deploy_fk.clientes", .ReferencedColumnNames = {"id"}, .DeleteRule = "NO ACTION"}}}
        pedidos.TableColumns = {New CommonTableColumn With {.Name = "id", .DataType = "int", .Table = pedidos},
                                New CommonTableColumn With {.Name = "cliente", .DataType = "int", .IsNullable = True, .Table = pedidos}}
        For i = 1 To 2
            Dim deploy As New DeployCatalogAction(New CommonCatalog With {.DataSource = Source(), .Dialect = SqlDialect.Ansi, .Tables = New List(Of ITable) From {clientes, pedidos}}, Source())
            Engine().Execute(deploy)
            Assert.Equal(ActionStatus.Correct, deploy.Status)
        Next
        Assert.Equal("fk_pedidos_clientes", CStr(Scalar("SELECT string_agg(constraint_name, ' ') FROM information_schema.table_constraints WHERE table_schema = 'deploy_fk' AND constraint_type = 'FOREIGN KEY'")))
    End Sub

End Class
