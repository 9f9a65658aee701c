' Clears the last-update times of a registered server's catalogs and reports.
Imports System.Runtime.CompilerServices

Public Module ExtensionesDeRegisteredServer
    <Extension>
    Friend Sub ResetUpdateTime(server As IRegisteredServer)
        server.LastTimeCatalogsUpdated = Nothing
        server.LastTimeReportsUpdated = Nothing
    End Sub

End Module
