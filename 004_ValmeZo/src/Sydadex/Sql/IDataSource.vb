Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Origen de datos: cómo llegar a una base de datos. El proveedor (SqlServer, ODBC, OLEDB) se
    ''' deduce del tipo y de la cadena de conexión (ver ExtensionesDeDataSource.DataProvider).
    ''' </summary>
    Public Interface IDataSource
        ' Name (ISource): con él una conexión del equipo se guarda en la configuración y se
        ' referencia desde un DatasourceNamed, y una importación masiva la nombra como fuente.
        Inherits ISource

        ''' <summary>
        ''' Cadena de conexión del proveedor; puede llevar @@ARCHITECTURE, que se sustituye al
        ''' conectar.
        ''' </summary>
        ReadOnly Property ConnectionString As String

        ''' <summary>
        ''' Dialecto SQL del origen. Nothing cuando no se ha indicado.
        ''' </summary>
        Property Dialect As SqlDialect?

    End Interface

End Namespace
