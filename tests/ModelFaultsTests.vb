Imports ValmeZo
Imports Sydadex.Etl

''' <summary>Where the program opens a project file's statement, when the file has a YAML header.</summary>
Public Class ModelFaultsTests
    Implements IDisposable

    Private ReadOnly Projects As New TestProjects

    Public Sub Dispose() Implements IDisposable.Dispose
        Projects.Dispose()
    End Sub

    <Fact>
    Public Sub StatementLinesCountTheYamlHeaderOfTheFile()
        Dim p = Projects.DefaultProject(New Dictionary(Of String, String) From {
            {"Tables/dwh.Lines.sql", "---" & vbLf & "Description: lines" & vbLf & "---" & vbLf & "-- a table" & vbLf & "CREATE TABLE dwh.Lines (Id int);"}})
        Dim table = p.SydadexFiles.Single(Function(f) f.FilePath.EndsWith("dwh.Lines.sql")).Buscar("dwh.Lines")
        Assert.Equal(5, table.Location.LineNumber)
    End Sub

End Class

''' <summary>A bulk table read from a Sydadex SQL query on the PostgreSQL source.</summary>
<Collection("ODBC database")>
Public Class ModelFaultsOdbcTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub SqlTableReadsItsColumnsAndRowsThroughTheSourcesDialect()
        Dim table As New SqlTableModel With {.SourceName = "odbc", .TargetTableName = "Top", .SydadexSql = "SELECT TOP 2 [nombre] FROM odbc_jobs.clientes ORDER BY id"}
        Dim bulk As New BulkAction With {.Sources = {Source()}, .TargetConnection = Source(), .Tables = New List(Of TableModel) From {table}}
        table.UpdateColumnsFromSource(bulk)
        Assert.Equal({"nombre"}, table.Columns.Select(Function(c) c.Name))
        Dim dt = table.ReadData(bulk.GetDataSource(table), bulk.GetEngineContext(table))
        Assert.Equal({"Ana", "Luis"}, dt.Rows.Cast(Of System.Data.DataRow).Select(Function(r) CStr(r(0))))
    End Sub

End Class
