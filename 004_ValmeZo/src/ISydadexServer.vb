''' <summary>
''' Three server contracts. IServerConfiguration holds settable settings, IServerInfo exposes
''' read-only status, and IServerEndpoint lists the URLs and identity that a connection uses.
''' Configuration and status share IsLogEnabled, UseHttpsRedirection and bindings, but configuration
''' keeps LogDataBase as a Sql.IDataSource and bindings as BindingConfiguration, whereas status
''' reports LogDataBase as a string with a separate LogDatabaseStatus and bindings as IBindingInfo.
''' </summary>
Public Interface IServerConfiguration
    Property ServerName As String
    ''' <summary>
    ''' InstallDirectory is marked Sql.SerializeAsString, unlike the DirectoryInfo members in
    ''' IMachineConfiguration and IReportExportOptions.
    ''' </summary>
    <Sql.SerializeAsString> Property InstallDirectory As IO.DirectoryInfo
    Property Bindings As IEnumerable(Of BindingConfiguration)
    Property ServerAddress As Uri
    Property LogDataBase As Sql.IDataSource
    Property IsLogEnabled As Boolean
    Property UseHttpsRedirection As Boolean
    Property GoogleAuthKeys As GoogleAuthKeys
End Interface

<Sql.SDL("SERVER CONFIGURATION")>
Public Interface IServerInfo
    ReadOnly Property BaseUri As Uri
    ''' <summary>
    ''' StartupTime is exposed as a string, whereas VersionDate is a Date.
    ''' </summary>
    ReadOnly Property StartupTime As String
    ReadOnly Property User As AuthenticatedUser
    ReadOnly Property ComputerName As String
    ReadOnly Property Version As String
    ReadOnly Property VersionDate As Date
    ReadOnly Property SydadexSqlVersion As String
    ReadOnly Property DeviceGuid As String
    ReadOnly Property Arquitecture As String
    ReadOnly Property OSFullName As String
    ReadOnly Property UseHttpsRedirection As Boolean
    ReadOnly Property IsLogEnabled As Boolean
    ReadOnly Property LogDataBase As String
    ReadOnly Property LogDatabaseStatus As String
    ReadOnly Property LogsUrl As Uri
    ReadOnly Property Bindings As IEnumerable(Of IBindingInfo)
    ReadOnly Property Forest As String
    ReadOnly Property ComputerDomain As String
    ReadOnly Property ActiveDirectoryRootPath As String
End Interface


<Sql.SDL("SERVER ENDPOINTS")>
Public Interface IServerEndpoint
    Property ServerUrl As Uri
    Property ConnectionName As String
    Property DataUrl As String
    Property SqlUrl As String
    Property DataWithoutSchematUrl As String
    Property SchemaUrl As String
    Property User As AuthenticatedUser
    Property ServerDomainName As String
    Property IisUserDomainName As String
    Property SydadexAnalysisMinimumSupportedVersion As String
End Interface

''' <summary>
''' Holds a single string key.
''' </summary>
Public Interface IStringKey
    Property Key As String
End Interface
