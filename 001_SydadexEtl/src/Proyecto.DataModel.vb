Imports ValmeZo
Imports Sydadex.Sql

Partial Public Class Proyecto
    Implements IDataModel

#Region "Reports"

    Private _Reports As List(Of EtlReport)

    ''' <summary>
    ''' The project's own reports; Nothing when it has none.
    ''' </summary>
    Public Property Reports As IEnumerable(Of EtlReport)
        Get
            Return _Reports
        End Get
        Set(value As IEnumerable(Of EtlReport))
            _Reports = value?.ToList
        End Set
    End Property

#End Region

#Region "Data sources"

    Public Event DataSourcesChanged As EventHandler

    Private _DataSources As List(Of IDataSource)

    ''' <summary>
    ''' Databases the project works with besides its environments' (listed in the database tree);
    ''' Nothing when there are none. Setting them raises DataSourcesChanged.
    ''' </summary>
    Public Property DataSources As IEnumerable(Of IDataSource)
        Get
            Return _DataSources
        End Get
        Set(value As IEnumerable(Of IDataSource))
            _DataSources = value?.ToList
            RaiseEvent DataSourcesChanged(Me, EventArgs.Empty)
        End Set
    End Property

    ''' <summary>
    ''' An engine context like CreateEngineContext's, connected to the given data source instead of
    ''' the active environment's.
    ''' </summary>
    Public Function CreateEngineContext(ds As IDataSource) As EngineContext
        Dim context As EngineContext = CreateEngineContext()
        context.Connection = ds?.ActualDatasource
        Return context
    End Function

    ''' <summary>
    ''' The T-SQL of the script: parsed with the strategies file and transpiled with the engine
    ''' context of the active environment, or of the given data source when useCurrentEnvironment
    ''' is False. Nothing is parsed until the result is enumerated.
    ''' </summary>
    Public Iterator Function Transpile(sydadexSql As String, useCurrentEnvironment As Boolean, ds As IDataSource) As IEnumerable(Of String)
        If sydadexSql.IsEmptyCode Then Return
        Dim context As EngineContext = If(useCurrentEnvironment, CreateEngineContext(), CreateEngineContext(ds))
        For Each instruccion In GetInstructions(sydadexSql)
            For Each linea In instruccion.Transpile(context)
                Yield linea
            Next
        Next
    End Function

#End Region

#Region "Catalogs"

    ''' <summary>
    ''' Catalog files outside the project folder that the project uses; Nothing when none.
    ''' </summary>
    Public Property CatalogsLocations As List(Of FileLocation)

    Private _LocationCatalogs As List(Of ICommonCatalog)

    ''' <summary>
    ''' The catalogs read from CatalogsLocations, read once and kept until ForgetCatalogs. A
    ''' location that cannot be read is skipped.
    ''' </summary>
    Private ReadOnly Property LocationCatalogs As IEnumerable(Of ICommonCatalog)
        Get
            If _LocationCatalogs Is Nothing Then
                Dim read As New List(Of ICommonCatalog)
                For Each location In CatalogsLocations.EmptyIfNull
                    Try
                        Dim cat = location.SydadexDeserialize(Of ICommonCatalog)()
                        If cat IsNot Nothing Then cat.InitializeCatalog() : read.Add(cat)
                    Catch ex As Exception
                        ex.ExcepcionSilenciosa
                    End Try
                Next
                _LocationCatalogs = read
            End If
            Return _LocationCatalogs
        End Get
    End Property

    ''' <summary>
    ''' Stores the locations together with the catalogs already read from them, so they are not
    ''' read again; tables and views work out their catalog references anew.
    ''' </summary>
    Public Sub SetCatalogs(locations As List(Of FileLocation), catalogs As List(Of ICommonCatalog))
        CatalogsLocations = locations
        _LocationCatalogs = catalogs
        ForgetCatalogReferences()
    End Sub

    ''' <summary>
    ''' Drops every catalog read (from the locations and the catalog files of the folder), so
    ''' they are read again on the next use, and the references tables and views keep to them.
    ''' </summary>
    Public Sub ForgetCatalogs()
        _LocationCatalogs = Nothing
        SetCatalogFiles()
        ForgetCatalogReferences()
    End Sub

    Private Sub ForgetCatalogReferences()
        For Each t In Tablas.Cast(Of TableOrViewStatementInfo).Concat(Vistas)
            t.ForgetCatalogReferences()
        Next
    End Sub

#End Region

#Region "Files"

    ''' <summary>
    ''' The strategies file, relative to the project folder; see StrategiesFile.
    ''' </summary>
    Public Property StrategiesFileName As String

    ''' <summary>
    ''' The job files under the jobs folder, excluded files left out.
    ''' </summary>
    Public ReadOnly Property JobFiles As IEnumerable(Of IO.FileInfo)
        Get
            If Carpeta Is Nothing OrElse Not JobsDirectory.Exists Then Return {}
            Return JobsDirectory.GetAllVisibleFiles(FileExtensions.Job).
                Where(Function(f) Not ExcludedFiles.Contains(Carpeta.RutaRelativa(f))).
                ToList
        End Get
    End Property

#End Region

#Region "Data model"

    ''' <summary>
    ''' The project as a data model (the data-model view's diagram): its tables.
    ''' </summary>
    Private ReadOnly Property TableModels As IEnumerable(Of ITableModel) Implements IDataModel.TableModels
        Get
            Return Tablas.Cast(Of ITableModel)
        End Get
    End Property

    ''' <summary>
    ''' Drops the statements parsed from every file and the engine context, so the next read
    ''' parses the files again and builds the context on the active environment.
    ''' </summary>
    Public Sub Forget() Implements IDataModel.Forget
        _EngineContext = Nothing
        For Each f In SydadexFiles
            f.ClearInstructions()
        Next
    End Sub

#End Region

End Class
