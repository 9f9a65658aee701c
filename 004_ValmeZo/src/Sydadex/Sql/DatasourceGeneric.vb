Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Origen dado por su cadena de conexión: ODBC (DSN= o Driver=), OLEDB (Provider=) o SQL
    ''' Server (Data Source=), según ExtensionesDeDataSource.DataProvider.
    ''' </summary>
    <SDL("GENERIC")>
    Public Class DatasourceGeneric
        Implements IDataSource

        Public Property Name As String Implements IDataSource.Name

        Public Property ConnectionString As String Implements IDataSource.ConnectionString

        Public Property Dialect As SqlDialect? Implements IDataSource.Dialect

        Public Overrides Function ToString() As String
            Return Me.ConnectionString
        End Function

    End Class

End Namespace
