Namespace Paneles
    ''' <summary>
    ''' None is the zero value, so an unset field reads as None.
    ''' </summary>
    Public Enum PanelEditorSydadexSqlCodeTypes

        None
        Query
        Expression
        CreateTable
        CreateProcedure
        CreateFunction
        ''' <summary>A script whose last statement is the query that gives its rows.</summary>
        Process
        ''' <summary>A single statement of any kind.</summary>
        Statement

    End Enum
End Namespace
