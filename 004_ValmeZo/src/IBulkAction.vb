' Bulk load settings: a CleanTableMode, a timeout, creation and empty-table switches, parameters,
' and a read-only source connection.
Imports Sydadex.Sql


Public Interface IBulkAction
    Property CleanMode As CleanTableMode
    Property CommandTimeout As Integer
    Property CreateIfNotExists As Boolean
    Property SkipEmptyTables As Boolean
    Property Parameters As IEnumerable(Of ISydadexConsulta)
    ReadOnly Property SourceConnection As IDataSource
End Interface
