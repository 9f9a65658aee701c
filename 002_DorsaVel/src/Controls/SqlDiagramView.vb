Namespace Controls
''' <summary>
''' The diagram of a SQL query (its tables and joins) under the name the views use: the same view as
''' <see cref="DiagramView"/>, built from SqlDiagram; derived views choose when it can be built and
''' which node comes first.
''' </summary>
Public Class SqlDiagramView
    Inherits DiagramView
End Class
End Namespace
