Imports Sydadex.Sql

<SDL("TABLE COLUMN")>
Public Interface ICommonTableColumn
    Inherits ITableColumn

    Property Guid As String
End Interface
