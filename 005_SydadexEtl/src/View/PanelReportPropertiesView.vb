' Report property tabs: the definition, a graph, or a Gantt chart.
Namespace View
Public Enum PanelReportPropertiesView
    Definition
    Graph
    Gantt
End Enum
End Namespace
