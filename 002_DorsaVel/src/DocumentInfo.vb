' Base for document summaries. The constructor records the catalog's identity and where data comes
' from: either a server endpoint, or the active local data source's type and database name.
' ServerInfo queries that endpoint on demand.
Imports ValmeZo
Imports Sydadex.Sql
Public MustInherit Class DocumentInfo

    Public Property CatalogGuid As String

    Public Property CatalogLocation As String

    Public Property UsesServerEndPoints As Boolean?
    Public Property ServerEndPoint As String

    Public Property DataSourceType As String

    Public Property DatabaseName As String
    Private _Server As String = Nothing

    Public Function ServerInfo() As String
        Try
            ' Downloads the endpoint URL with "info" appended. It returns Nothing when there is no
            ' endpoint, and on any exception it returns the error's message instead of throwing,
            ' so the result may be error text.
            Return ServerEndPoint?.ToUri.CombineUrl("info").DownloadString(0)
        Catch ex As Exception
            Return ex.FullMessage
        End Try
    End Function
    Public Sub New(catalogDefinition As Common.ICatalogDefinition, cat As Common.ICommonCatalog)
        If catalogDefinition IsNot Nothing Then
            ' The Guid is set only for file definitions and the location only for server file
            ' definitions; any other type leaves them Nothing.
            CatalogGuid = TryCast(catalogDefinition, Common.IFileDefinition)?.Guid
            CatalogLocation = TryCast(catalogDefinition, Common.ServerFileDefinition)?.Localizator
        End If
        If cat IsNot Nothing Then
            UsesServerEndPoints = cat.UsesServerEndPoints
            ServerEndPoint = cat.ServerEndpoints?.ServerUrl?.ToString
            ' Data source type and database name are filled in only when no server endpoints are
            ' used.
            If Not cat.UsesServerEndPoints Then
                Dim ds = cat.ActiveDataSource().ActualDatasource()
                DataSourceType = ds?.[GetType]().SdlName
                DatabaseName = ds?.DatabaseName
            End If
        End If

    End Sub
End Class
