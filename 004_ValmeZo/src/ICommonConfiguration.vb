' Shared configuration: connections, registered servers, a default SQL Server cube connection, a
' default scanner, a local cubes folder, the engine context, the language and an auto-update
' switch.
Imports Sydadex.Sql

Public Interface ICommonConfiguration
    Property Connections As IEnumerable(Of IDataSource)
    Property Servers As IEnumerable(Of RegisteredServer)
    Property DefaultCubeConnection As DatasourceSqlServer
    Property DefaultScanner As String
    Property LocalCubesFolder As System.IO.DirectoryInfo
    Property Environment As IEngineContext
    Property Language As Languages
    Property AutoUpdate As Boolean
End Interface
