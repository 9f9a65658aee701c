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

End Class
