' Panels for query, name and SQL table models share the same three tabs: general, columns and
' values.
Namespace View
Public Enum PanelQueryTableModelViews
    General
    Columns
    ShowValues
End Enum

Public Enum PanelNameTableModelViews
    General
    Columns
    ShowValues
End Enum

Public Enum PanelSqlTableModelViews
    General
    Columns
    ShowValues
End Enum

End Namespace
