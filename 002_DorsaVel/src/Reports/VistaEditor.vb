' Names the editor views: design, CronoSql, SQL, diagram and table.
Namespace Reports
    Public Enum VistaEditor
        Design
        CronoSql
        Sql
        Diagram
        Table
    End Enum
End Namespace
