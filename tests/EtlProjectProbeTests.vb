Imports System.IO
Imports ValmeZo
Imports Sydadex.Sql
Imports Sydadex.Etl

''' <summary>
''' The ETL project model tried as the desktop program's user works with it: a project made from
''' the default template in a new folder, its files, data model and actions.
''' </summary>
Public Class EtlProjectProbeTests
    Implements IDisposable

    Private ReadOnly Projects As New TestProjects

    Public Sub Dispose() Implements IDisposable.Dispose
        Projects.Dispose()
    End Sub

    <Fact>
    Public Sub DataModelCountsAForeignKeyAddedByAlterTable()
        Dim p = Projects.DefaultProject(New Dictionary(Of String, String) From {
            {"Tables/dwh.Customers.sql", "CREATE TABLE dwh.Customers (Id int PRIMARY KEY, RegionId int);" & vbLf & "GO" & vbLf &
                                         "ALTER TABLE dwh.Customers ADD CONSTRAINT FK_Customers_Regions FOREIGN KEY (RegionId) REFERENCES dwh.Regions (Id);"},
            {"Tables/dwh.Regions.sql", "CREATE TABLE dwh.Regions (Id int PRIMARY KEY);"}})
        Dim model As IDataModel = p
        Dim customers = Assert.Single(model.FindTableChildren(model.FindTable("dwh.Regions".ToIdentifier)))
        Assert.Equal("[dwh].[Regions]", Assert.Single(customers.Joins).ParentName)
    End Sub

    <Fact>
    Public Sub StatementSqlShownIsTranspiledAsTheActiveEnvironmentRunsIt()
        Dim p = Projects.DefaultProject()
        ' The SQL the statement diagram and the table preview show (Transpile of one text).
        Dim sql = String.Join(vbLf, p.Transpile("CREATE PROCEDURE dwh.LoadCustomers AS" & vbLf & "LOAD INTO dwh.Customers KEY (Id) SELECT Id, Name FROM staging.Customers;"))
        Assert.Contains("THEN UPDATE SET t.[DeleteDate] = getdate()", sql)
        p.EntornoActivo = p.Entornos.NuevoEntorno(New Entorno With {.Name = "pg", .Datasource = New DatasourceGeneric With {.ConnectionString = "Driver={PostgreSQL Unicode}", .Dialect = SqlDialect.Ansi}})
        Assert.EndsWith("LIMIT 1", Assert.Single(p.Transpile("SELECT TOP 1 Name FROM dwh.Customers")))
    End Sub

End Class
