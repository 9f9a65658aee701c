Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Vistas de metadatos, sin el prefijo Crono$ (ver ExtensionesDeDataSource.SelectSql).
    ''' </summary>
    Public Enum CronoViewName
        Databases
        Schemas
        Tables
        Columns
        Constraints
        ConstraintsColumns
        ForeignKeys
        Indexes
        Routines
        RoutineParameters
        LogTable
    End Enum

End Namespace
