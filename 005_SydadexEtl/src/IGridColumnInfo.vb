' Saved state of one grid column, read from JSON: its id, sort direction and index, width and
' visibility.
Imports System
Imports Sydadex.Sql
<SDL("GRID COLUMN INFO", SerializationModes.FromJson)>
Public Interface IGridColumnInfo

    Property Id As String

    Property SortOrder As DevExpress.Data.ColumnSortOrder
    Property SortIndex As Integer

    Property Width As Double

    Property Visible As Boolean

End Interface
