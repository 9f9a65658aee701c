' Report views: two SQL text forms, a table, a graph, or a Gantt chart.
Namespace View
Public Enum PanelReportView
    SydadexSql
    Sql
    Table
    Graph
    Gantt
End Enum
End Namespace
