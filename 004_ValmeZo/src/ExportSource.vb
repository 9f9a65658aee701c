Imports System.Collections.Concurrent
Imports System.IO

''' <summary>
''' What an export job reads: its catalog files, the connection their queries run on when a
''' catalog has none of its own, and the tree of queries. As a data model, each query is a table.
''' </summary>
<Sql.SDL("EXPORT SOURCE")>
Public Class ExportSource
    Inherits ExportQueryGroup
    Implements IDataModel

    Public Property Catalogs As List(Of FileInfo) = New List(Of FileInfo)

    Public Property Connection As IDataSource

    ''' <summary>
    ''' The catalogs read from Catalogs, by Guid, until Forget.
    ''' </summary>
    Private ReadOnly LoadedCatalogs As New ConcurrentDictionary(Of String, ICommonCatalog)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' The catalog of Catalogs with this Guid, or Nothing.
    ''' </summary>
    Public Function GetCatalogByGuid(guid As String) As ICommonCatalog
        If guid.IsNullOrEmpty Then Return Nothing
        If LoadedCatalogs.IsEmpty Then
            For Each f In Catalogs.EmptyIfNull.Where(Function(c) c.Exists)
                Dim cat = f.TrySydadexDeserialize(Of ICommonCatalog)
                If cat?.Guid IsNot Nothing Then LoadedCatalogs.TryAdd(cat.Guid, cat)
            Next
        End If
        Dim found As ICommonCatalog = Nothing
        LoadedCatalogs.TryGetValue(guid, found)
        Return found
    End Function

    ''' <summary>
    ''' The connection a catalog's queries run on: its own, else the job's.
    ''' </summary>
    Public Function GetDataSource(catalog As ICommonCatalog) As IDataSource
        Return If(catalog?.CustomConnection, If(catalog?.DataSource, Connection))
    End Function

    Private ReadOnly Property TableModels As IEnumerable(Of ITableModel) Implements IDataModel.TableModels
        Get
            Return AllQueries.Select(Function(q) DirectCast(New QueryTableModel With {
                                         .TargetTableName = q.Name,
                                         .Query = q.Query,
                                         .Columns = q.Query?.Columns.EmptyIfNull.Select(Function(c) DirectCast(New CommonTableColumn With {.Name = c.Alias}, ICommonTableColumn)).ToList
                                     }, ITableModel)).ToList
        End Get
    End Property

    Public Sub Forget() Implements IDataModel.Forget
        LoadedCatalogs.Clear()
    End Sub

End Class
