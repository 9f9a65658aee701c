Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Operaciones del lenguaje que necesitan consultar la base de datos mientras se traduce.
    ''' La implementa SydadexSqlDynamic; se obtiene con el localizador de servicios.
    ''' </summary>
    Public Interface ISydadexSqlDynamic

        Function ExecuteQuery(query As ISydadexConsulta, engine As ISharedContext) As DataTable

        Function CreateOrAlterTableAsQuery(etl As IEtlStatement, engine As ISharedContext) As IEnumerable(Of String)

        Function GetColumnsNames(query As ISydadexConsulta, engine As ISharedContext) As IEnumerable(Of String)

    End Interface

End Namespace
