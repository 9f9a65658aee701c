Imports System.IO
Imports ValmeZo
Imports Sydadex.Sql
Imports Sydadex.Etl

''' <summary>
''' The data behind the ETL program's designers: the project's data model diagram and the bulk
''' importation job the data model designer writes.
''' </summary>
Public Class EtlModelProbeTests
    Implements IDisposable

    Private ReadOnly Projects As New TestProjects

    Public Sub Dispose() Implements IDisposable.Dispose
        Projects.Dispose()
    End Sub

    <Fact>
    Public Sub DataModelDiagramShowsTheColumnsAndForeignKeysOfTheProjectsTables()
        Dim p = Projects.DefaultProject(New Dictionary(Of String, String) From {
            {"Tables/dwh.Customers.sql", "CREATE TABLE dwh.Customers (Id int PRIMARY KEY, RegionId int REFERENCES dwh.Regions (Id));"},
            {"Tables/dwh.Regions.sql", "CREATE TABLE dwh.Regions (Id int PRIMARY KEY);"}})
        ' The diagram view's model is the project: its tables, each table's columns, and the tables joining to it.
        Dim model As IDataModel = p
        Dim regions = model.FindTable("dwh.Regions".ToIdentifier)
        Dim customers = Assert.Single(model.FindTableChildren(regions))
        Assert.Equal("[dwh].[Customers]", customers.Identifier.FullName)
        Assert.Equal({"Id", "RegionId"}, customers.Columns.Select(Function(c) c.Name))
        Assert.Equal("[dwh].[Regions]", Assert.Single(customers.Joins).ParentName)
    End Sub

    <Fact>
    Public Sub BulkJobIsReadBackWithItsTablesOfEachKind()
        Dim p = Projects.DefaultProject()
        Dim source As New DatasourceGeneric With {.Name = "erp", .ConnectionString = "Driver={No such driver}"}
        Dim bulk As New BulkAction With {.Name = "Import", .Sources = {source}, .TargetConnection = source, .Tables = New List(Of TableModel) From {
            New NameTableModel With {.SourceName = "erp", .TableName = "sales.Orders", .TargetTableName = "Orders",
                                     .Columns = {New CommonTableColumn With {.Name = "Id", .DataType = "int"}}},
            New SqlTableModel With {.SourceName = "erp", .TargetTableName = "Open", .SydadexSql = "SELECT Id FROM sales.Orders"}}}
        ' As the new importation job command writes it, and the jobs folder reads it back.
        Dim file = p.JobsDirectory.Combine("Import.job")
        file.WriteText(bulk.SydadexSerialize)
        Dim read = Assert.IsType(Of BulkAction)(file.TrySydadexDeserialize(Of EngineAction))
        Dim orders = Assert.IsType(Of NameTableModel)(read.Tables(0))
        Assert.Equal("sales.Orders", orders.TableName)
        Assert.Equal("Id", Assert.Single(orders.Columns).Name)
        Assert.Equal("SELECT Id FROM sales.Orders", Assert.IsType(Of SqlTableModel)(read.Tables(1)).SydadexSql)
        Assert.Same(read.Sources.Single, read.GetSource(read.Tables(1)))
    End Sub

End Class
