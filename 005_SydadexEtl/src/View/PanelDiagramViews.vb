' Views of the diagram panel: the diagram itself, or two SQL text forms.
Namespace View
Public Enum PanelDiagramViews
    Diagram
    SydadexSql
    Sql
End Enum
End Namespace
