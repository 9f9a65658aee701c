''' <summary>
''' A catalog query of an export job. The catalog is found by CatalogGuid among the job's
''' catalogs, because the query's Catalog is not saved with it.
''' </summary>
<Sql.SDL("EXPORT QUERY")>
Public Class ExportQuery
    Implements IExportQueryBase

    Public Property Name As String Implements IExportQueryBase.Name

    Public Property Query As Query

    Public Property CatalogGuid As String

    ''' <summary>
    ''' Runs the query through its catalog and returns its rows, as the only table of a new
    ''' DataSet, named after the query.
    ''' </summary>
    Public Function Table(source As ExportSource) As DataTable
        Dim catalog = source.GetCatalogByGuid(CatalogGuid)
        If catalog IsNot Nothing Then Query.Catalog = catalog
        If Query.Catalog Is Nothing Then Throw New CatalogNotFoundException(CatalogGuid)
        Dim dt = source.GetDataSource(Query.Catalog).ExecuteQuery(Query.Catalog.TranspileSingle(Query.SydadexSql), Name)
        dt.TableName = Name
        If dt.DataSet Is Nothing Then
            Dim ds As New DataSet(Name)
            ds.Tables.Add(dt)
        End If
        Return dt
    End Function

    Public Overrides Function ToString() As String
        Return Name
    End Function

End Class
