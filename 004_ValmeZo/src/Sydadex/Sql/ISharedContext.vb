Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Lo que el lenguaje necesita del contexto de ejecución: la conexión, los catálogos, las
    ''' opciones de ETL y de análisis y las variables vigentes.
    ''' </summary>
    Public Interface ISharedContext
        Inherits IVariableRepository, IExpressionProvider

        Property Connection As IDataSource

        Property Catalogs As IEnumerable(Of ICatalog)

        Property EtlOptions As IEtlOptions

        Property ParseOptions As IParseOptions

    End Interface

End Namespace
