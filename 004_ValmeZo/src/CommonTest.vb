' Base class for tests built on CronoSqlTest that finds shared test resources, builds SQL Server
' LocalDB data sources and loads catalog metadata. Resource paths are derived from GitDirectory or
' from a git token, so they only resolve when those folders exist. The data-source helpers form a
' chain: EngineConBiblioLocal wraps BiblioDataSource, which calls LocalDbDatasource with a fixed
' database name. The Sylerex helpers all build on the folder that SylerexSamplesDirectory returns.
Imports System.IO
Imports Crono.Sql

Public MustInherit Class CommonTest
    Inherits CronoSqlTest
    ''' <summary>
    ''' This is a fixed literal rather than a value read from the clock, so expectations built on it
    ''' stay the same from one run to the next.
    ''' </summary>
    Protected Const AnyoActual As Integer = 2023

    Public ReadOnly Property CronoRepositoryResources As DirectoryInfo
        Get
            ' This goes up one level from GitDirectory, to its parent, before going down into
            ' CronoRepository\TestResources.
            Return GitDirectory.Parent.CombineDirectory("CronoRepository\TestResources")
        End Get
    End Property

    Public Shared ReadOnly Property TestResourcesDirectory As DirectoryInfo
        Get
            Return GitDirectory.CombineDirectory("tests\Resources")
        End Get
    End Property

    Public Shared ReadOnly Property _CommonResources As DirectoryInfo
        Get
            ' Resolved from the "{git:TelviZo}" token instead of GitDirectory, so it can
            ' point somewhere other than TestResourcesDirectory.
            Return "{git:TelviZo}".ToDirectoryInfo.CombineDirectory("tests\Resources")
        End Get
    End Property

    Public Shared ReadOnly Property LaBiblioFile As FileInfo
        Get
            Return TestResourcesDirectory.Combine("LA BIBLIO.metadata")
        End Get
    End Property
    Public Shared Function LocalDbDatasource() As DatasourceSqlServer
        ' Passing Nothing leaves DatabaseName as Nothing, so the data source names the server but
        ' no database.
        Return LocalDbDatasource(Nothing)
    End Function

    Public Shared Function LocalDbDatasource(dbName As String) As IDataSource
        Return New DatasourceSqlServer() With {
                .Server = "(localdb)\v11.0",
                .DatabaseName = dbName
                }
    End Function

    Friend Shared Function BiblioDataSource() As IDataSource
        Return LocalDbDatasource("BI_BIBLIO")
    End Function

    Friend Function EngineConBiblioLocal() As EngineContext
        Return New EngineContext With {.Connection = BiblioDataSource()}
    End Function

    Friend ReadOnly Property LaBiblio As ICommonCatalog
        Get
            ' Nothing is cached here. Each access reads and deserializes the metadata file again,
            ' so changes made to one returned catalog don't show up in the next.
            Return LaBiblioFile.CronoDeserialize(Of ICommonCatalog)
        End Get
    End Property

    Friend ReadOnly Property BiblioApiCatalog As CommonCatalog
        Get
            Return TestResourcesDirectory.Combine("BiblioApi.metadata").CronoDeserialize(Of ICommonCatalog)
        End Get
    End Property
    Protected Shared Function CreateTempFolder() As DirectoryInfo
        Return TempDirectory.CombineExistingDirectory("temp-" & Maths.CreateGuid(12))
    End Function

    Protected Shared Sub DeleteLicence()
        LicenceConfiguration.DeleteLicence()
    End Sub

    Friend Function SylerexSamplesDirectory() As DirectoryInfo
        ' All Sylerex helpers resolve inside the folder returned here.
        Return CronoRepositoryResources.Combine("XML Sylerex.zip").UnZipDirectoryOnce(Nothing)
    End Function

    Friend Function SylerexXmlFile() As FileInfo
        ' Each of these helpers calls SylerexSamplesDirectory again instead of keeping its result.
        Return SylerexSamplesDirectory.Combine("sylerex.xml")
    End Function
    Friend Function SylerexSchemaFile() As FileInfo
        Return SylerexSamplesDirectory.Combine("sylerexSchema.xml")
    End Function
    Friend Function SylerexXmlDirectory() As DirectoryInfo
        Return SylerexSamplesDirectory.CombineDirectory("XML")
    End Function

End Class
