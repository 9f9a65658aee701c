' A registered server: its catalogs and reports, drive, server type, directory and Uri, the
' display modes for catalogs and reports, and the last update times for each. The update times are
' nullable, and Drive is marked Sql.NoSerialize.
#Region "RECENTS"

<Sql.SDL("REGISTERED SERVER")>
Public Interface IRegisteredServer
    Property Name As String
    Property Catalogs As CatalogDefinition
    Property Reports As ReportDefinition
    <Sql.NoSerialize> Property Drive As IDrive
    Property RegisteredServerType As RegisteredServerType
    Property DirectoryLocation As IDirectoryLocation
    Property ServerUri As Uri
    Property DisplayModeCatalogs As ServerFilesDisplayMode
    Property DisplayModeReports As ServerFilesDisplayMode
    ReadOnly Property AllowFilePublication As Boolean
    Property IsDemo As Boolean
    Property LastTimeCatalogsUpdated As Date?
    Property LastTimeReportsUpdated As Date?
End Interface

#End Region
