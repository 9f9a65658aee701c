' A column name and its OrderMode, serialized as XML.
Imports Sydadex.Sql

<SDL("COLUMN ORDER", SerializationModes.XML)>
Public Interface IColumnOrder
    Property ColumnName As String
    Property OrderMode As OrderMode
End Interface
