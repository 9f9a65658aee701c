' Selects the SQL editor view: CronoSql text, SQL text or diagram.
Namespace Paneles


    Public Enum VistasEditorSql
        CronoSql
        Sql
        Diagram
    End Enum

End Namespace
