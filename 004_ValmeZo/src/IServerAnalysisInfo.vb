''' <summary>
''' Describes a server as seen by the analysis side: its address and its catalog, report, save, log
''' and info locations, the authenticated user, domain names, device guid, server version, minimum
''' supported analysis version and a list of syntax errors. LogsUrl and InfoUrl are strings, while
''' the other addresses are Uri.
''' </summary>
<Sql.SDL("SERVER")>
Public Interface IServerAnalysisInfo

    Property Name As String
    Property ServerAddress As Uri
    Property CatalogsUrl As Uri
    Property ReportsUrl As Uri
    Property User As AuthenticatedUser
    Property SydadexServerVersion As String
    Property ServerDomainName As String
    Property IisUserDomainName As String
    Property DeviceGuid As String
    Property SaveReportUrl As Uri
    Property LogsUrl As String
    Property InfoUrl As String
    Property SintaxErrors As IEnumerable(Of String)
    Property SydadexAnalysisMinimumSupportedVersion As String

End Interface
