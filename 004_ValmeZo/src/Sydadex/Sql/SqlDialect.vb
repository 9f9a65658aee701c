Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Dialecto SQL al que se traduce el código. Anything es T-SQL sin restricciones de versión;
    ''' Ansi es SQL estándar para orígenes que no son SQL Server (PostgreSQL, MariaDB, SQLite por
    ''' ODBC): identificadores entre comillas dobles y sin TOP.
    ''' </summary>
    Public Enum SqlDialect
        Anything
        NotDefined
        SqlServer2000
        Ansi
    End Enum

End Namespace
