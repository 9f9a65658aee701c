Imports ValmeZo

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Referencia, por su nombre, a una conexión guardada en la configuración del equipo; se
    ''' resuelve con ActualDatasource al usarla.
    ''' </summary>
    <SDL("NAMED")>
    Public Class DatasourceNamed
        Implements IDataSource

        Public Property Name As String Implements IDataSource.Name

        Public Property DatasourceName As String

        Public Property Dialect As SqlDialect? Implements IDataSource.Dialect

        ''' <summary>
        ''' La de la conexión configurada con ese nombre; Nothing si no la hay.
        ''' </summary>
        <NoSerialize>
        Public ReadOnly Property ConnectionString As String Implements IDataSource.ConnectionString
            Get
                Dim def = Global.ValmeZo.Config.Common.Connections.EmptyIfNull.
                    Where(Function(d) d IsNot Me AndAlso Not TypeOf d Is DatasourceNamed AndAlso String.Equals(d.Name, Me.DatasourceName)).
                    FirstOrDefault()
                Return def?.ConnectionString
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Me.DatasourceName
        End Function

    End Class

End Namespace
