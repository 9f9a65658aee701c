Imports Sydadex.Sql

<SDL("TABLE COLUMN")>
Public Interface ICommonTableColumn
    Inherits ITableColumn

    Property Guid As String

    ''' <summary>
    ''' The column is part of the table's primary key (the bulk designer marks it).
    ''' </summary>
    Property IsPk As Boolean
End Interface
