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

    End Enum
End Namespace
