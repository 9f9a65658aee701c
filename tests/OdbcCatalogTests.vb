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

    ''' <summary>A catalog's foreign key deploys, and is added once when deployed twice, also when its columns are named as the columns they reference.</summary>
    <Theory>
    <InlineData("deploy_fk", "cliente", "id")>
    <InlineData("deploy_fk_same", "cliente_id", "cliente_id")>
    Public Sub ACatalogWithAForeignKeyDeploysTwiceOnAnAnsiSource(schema As String, column As String, referenced As String)
        Scalar($"DROP SCHEMA IF EXISTS {schema} CASCADE; CREATE SCHEMA {schema}; SELECT 1")
        Dim clientes As New CommonTable(schema, "clientes") With {.PkColumns = {referenced}}
        clientes.TableColumns = {New CommonTableColumn With {.Name = referenced, .DataType = "int", .Table = clientes}}
        Dim pedidos As New CommonTable(schema, "pedidos") With {.PkColumns = {"id"}, .ForeignKeys = {New ForeignKey With {
            .Name = "fk_pedidos_clientes", .ColumnNames = {column}, .ReferencedTableName = schema & ".clientes", .ReferencedColumnNames = {referenced}, .DeleteRule = "NO ACTION"}}}
        pedidos.TableColumns = {New CommonTableColumn With {.Name = "id", .DataType = "int", .Table = pedidos},
                                New CommonTableColumn With {.Name = column, .DataType = "int", .IsNullable = True, .Table = pedidos}}
        For i = 1 To 2
            Dim deploy As New DeployCatalogAction(New CommonCatalog With {.DataSource = Source(), .Dialect = SqlDialect.Ansi, .Tables = New List(Of ITable) From {clientes, pedidos}}, Source())
            Engine().Execute(deploy)
            Assert.Equal(ActionStatus.Correct, deploy.Status)
        Next
        Assert.Equal("fk_pedidos_clientes", CStr(Scalar($"SELECT string_agg(constraint_name, ' ') FROM information_schema.table_constraints WHERE table_schema = '{schema}' AND constraint_type = 'FOREIGN KEY'")))
    End Sub

End Class
