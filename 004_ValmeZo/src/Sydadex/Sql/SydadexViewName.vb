Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Vistas del sistema de la base de datos; el primer guion bajo separa el esquema del nombre
    ''' (dbo_migration_subsystem_size es dbo.migration_subsystem_size).
    ''' </summary>
    Public Enum SydadexViewName
        dbo_migration_subsystem_size
        dbo_migration_transactions_inproc
    End Enum

End Namespace
