Imports Sydadex.Sql

Namespace Paneles
''' <summary>
''' Options of the data source selection panel: the source it starts from, the source types offered
''' (all when Nothing), whether the source is a named connection and whether the extra functions are shown.
''' </summary>
Public Class PanelDataSourceOptions
    Public Property DefaultValue As IDataSource
    Public Property AvailableDataSourceTypes As IEnumerable(Of Type)
    Public Property IsNamedDataSource As Boolean
    Public Property ShowAdditionalFunctions As Boolean
End Class
End Namespace
