Imports System.IO
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>Faults a new user meets with the web API and the jobs, each through the program's own code.</summary>
Public Class ApiJobsProbeTests
    Implements IClassFixture(Of ApiServiceFixture)

    Private ReadOnly Fixture As ApiServiceFixture

    Public Sub New(fixture As ApiServiceFixture)
        Me.Fixture = fixture
    End Sub

    ''' <summary>
    ''' The generated client's UpdateAuthor after GetAuthor leaves the catalog's identity column out of the SET
    ''' (SQL Server and PostgreSQL refuse to update it); the resource's predicate finds the row.
    ''' </summary>
    <Fact>
    Public Sub PutLeavesTheIdentityOutOfTheUpdate()
        Fixture.Api.Catalog.Tables.First.TableColumns.First.IsIdentity = True
        Dim client = Fixture.Client
        Dim author = client.GetAuthor("2")
        author.Name = "Julio Cortazar"
        Assert.Equal("PUT executed.", CStr(client.UpdateAuthor("2", author)))
        Assert.Matches("^UPDATE authors\s+SET\s+Name='Julio Cortazar'\s+WHERE\s+\[Id\] = 2\s*$", Fixture.Api.ExecutedQueries.Last)
        Assert.Equal("Julio Cortazar", CStr(Fixture.Scalar("SELECT Name FROM authors WHERE Id = 2")))
    End Sub

End Class

<Collection("ODBC database")>
Public Class JobsProbeTests
    Inherits OdbcDatabaseTests

    ''' <summary>A CSV export of a job run from its file writes its relative FILE NAME in the job's folder.</summary>
    <Fact>
    Public Sub CsvOfAJobWritesInTheJobsFolder()
        Dim folder = Directory.CreateTempSubdirectory("csv-job")
        File.WriteAllText(Path.Combine(folder.FullName, "Export.job"), "CSV FILE NAME 'clientes.csv' QUERY 'SELECT nombre FROM odbc_jobs.clientes ORDER BY id'")
        Dim run As New ExecuteTelviZoCodeAction(New FileInfo(Path.Combine(folder.FullName, "Export.job")), Nothing)
        Engine().Execute(run)
        Dim lines = File.ReadAllLines(Path.Combine(folder.FullName, "clientes.csv"))
        folder.Delete(True)
        Assert.Contains("Eva", lines.Last)
    End Sub

    ''' <summary>A catalog's foreign key whose columns are named as the columns it references deploys (FOREIGN KEY (..) is written).</summary>
    <Fact>
    Public Sub ACatalogForeignKeyOnColumnsNamedAsTheReferencedOnesDeploys()
        Scalar("DROP SCHEMA IF EXISTS deploy_fk_same CASCADE; CREATE SCHEMA deploy_fk_same; SELECT 1")
        Dim clientes As New CommonTable("deploy_fk_same", "clientes") With {.PkColumns = {"cliente_id"}}
        clientes.TableColumns = {New CommonTableColumn With {.Name = "cliente_id", .DataType = "int", .Table = clientes}}
        Dim pedidos As New CommonTable("deploy_fk_same", "pedidos") With {.PkColumns = {"id"}, .ForeignKeys = {New ForeignKey With {
            .Name = "fk_pedidos_clientes", .ColumnNames = {"cliente_id"}, .ReferencedTableName = "deploy_fk_same.clientes", .ReferencedColumnNames = {"cliente_id"}, .DeleteRule = "NO ACTION"}}}
        pedidos.TableColumns = {New CommonTableColumn With {.Name = "id", .DataType = "int", .Table = pedidos},
                                New CommonTableColumn With {.Name = "cliente_id", .DataType = "int", .IsNullable = True, .Table = pedidos}}
        Dim deploy As New DeployCatalogAction(New CommonCatalog With {.DataSource = Source(), .Dialect = SqlDialect.Ansi, .Tables = New List(Of ITable) From {clientes, pedidos}}, Source())
        Engine().Execute(deploy)
        Assert.Equal(ActionStatus.Correct, deploy.Status)
        Assert.Equal(1L, CLng(Scalar("SELECT count(*) FROM information_schema.table_constraints WHERE table_schema = 'deploy_fk_same' AND constraint_type = 'FOREIGN KEY'")))
    End Sub

End Class
