Imports System.IO

''' <summary>
''' Opciones de ejecución del motor que se heredan de la configuración y de las carpetas
''' (EngineContext.FillWith, ExtensionesDeFileSystemInfo.EngineContextHeader).
''' </summary>
Public Interface IEngineContext
    Inherits Sql.ISharedContext

    Property CatalogFile As IFileLocation

    Property DownloadsDirectory As DirectoryInfo

    Property DefaultTextEditor As FileInfo

    Property NetworkCredentials As IEnumerable(Of HostNetworkCredentials)

    Property Proxy As INetworkProxy

    Property BakDirectory As DirectoryInfo

    Property MailAccount As MailConfiguration

    Property GitHubToken As IGitHubToken

    Property AmazonKey As IAmazonKey

    Property CalendasToken As ICalendasToken

    ReadOnly Property AssemblyShortDescription As String

End Interface
