' Holds one registered source of catalog and report definitions: either a remote server reached
' through ServerUri or a directory location. Which kind it is depends only on whether
' DirectoryLocation is set. The refresh methods reload definitions in one of two ways. A server is
' queried for its analysis info, and its catalogs or reports are deserialized from the URLs that
' info returns. A location instead has its definitions built from the directory. Each successful
' refresh records the time and raises Updated. Encrypt, Decrypt and the async refresh all rely on
' the whole object surviving a serializer round trip.
Imports Sydadex.Sql

Public Class RegisteredServer
    Implements IRegisteredServer

#Region "Params"

    ''' <summary>
    ''' The getter returns Nothing, so the setter only converts a drive into a location via
    ''' CreateDirectoryLocation(String.Empty). Assigning Nothing clears DirectoryLocation, which
    ''' turns the entry into the server kind.
    ''' </summary>
    <NoSerialize>
    Public Property Drive As IDrive Implements IRegisteredServer.Drive
        Get
            Return Nothing
        End Get
        Set(ByVal value As IDrive)
            Me.DirectoryLocation = If(value IsNot Nothing, value.CreateDirectoryLocation(String.Empty), Nothing)
        End Set
    End Property

    Public Property DirectoryLocation As IDirectoryLocation Implements IRegisteredServer.DirectoryLocation

    Public Property ServerUri As Uri Implements IRegisteredServer.ServerUri

    Public Property DisplayModeCatalogs As ServerFilesDisplayMode Implements IRegisteredServer.DisplayModeCatalogs
    Public Property DisplayModeReports As ServerFilesDisplayMode Implements IRegisteredServer.DisplayModeReports

    Public Property LastTimeCatalogsUpdated As Date? Implements IRegisteredServer.LastTimeCatalogsUpdated
    Public Property LastTimeReportsUpdated As Date? Implements IRegisteredServer.LastTimeReportsUpdated

    ''' <summary>
    ''' A catalog set that was never loaded always needs updating. Otherwise the result is True only
    ''' when Duration of the stored date exceeds 7 in TotalDays, so 7.5 gives True and exactly 7
    ''' gives False.
    ''' </summary>
    Public ReadOnly Property NeedCatalogsToBeUpdated As Boolean
        Get
            If Me.LastTimeCatalogsUpdated Is Nothing Then Return True
            Return Me.LastTimeCatalogsUpdated.Value.Duration.TotalDays > 7
        End Get
    End Property

    Public ReadOnly Property NeedReportsToBeUpdated As Boolean
        Get
            If Me.LastTimeReportsUpdated Is Nothing Then Return True
            Return Me.LastTimeReportsUpdated.Value.Duration.TotalDays > 7
        End Get
    End Property
    ''' <summary>
    ''' IsDemo is checked first because a demo entry has only a ServerUri and would otherwise get
    ''' the plain server icon. Only location entries reach DirectoryLocation.Icon16.
    ''' </summary>
    Public ReadOnly Property Icon16 As Images16
        Get
            If Me.IsDemo Then
                Return Images16.ServerUnknown
            ElseIf Me.IsSydadexServer Then
                Return Images16.Server
            Else
                Return Me.DirectoryLocation.Icon16
            End If
        End Get
    End Property

    Public ReadOnly Property Icon32 As Images32
        Get
            If Me.IsDemo Then
                Return Images32.ServerUnknown
            ElseIf Me.IsSydadexServer Then
                Return Images32.Server
            Else
                Return Me.DirectoryLocation.Icon32
            End If
        End Get
    End Property

    ''' <summary>
    ''' The getter is derived, not stored. The setter only clears the member that does not fit the
    ''' chosen kind. Setting Location clears ServerUri, but the getter reports Location only once
    ''' DirectoryLocation is assigned.
    ''' </summary>
    Public Property RegisteredServerType As RegisteredServerType Implements IRegisteredServer.RegisteredServerType
        Get
            Return If(Me.DirectoryLocation IsNot Nothing, Common.RegisteredServerType.Location, Common.RegisteredServerType.Server)
        End Get
        Set(ByVal value As RegisteredServerType)
            If value = Common.RegisteredServerType.Location Then
                Me.ServerUri = Nothing
            Else
                Me.DirectoryLocation = Nothing
            End If
        End Set
    End Property

    Public ReadOnly Property IsSydadexServer As Boolean
        Get
            Return Me.RegisteredServerType = Common.RegisteredServerType.Server
        End Get
    End Property

    ''' <summary>
    ''' AndAlso short-circuits, so DirectoryLocation is dereferenced only for location entries.
    ''' Those are exactly the entries where it is non-Nothing.
    ''' </summary>
    Public ReadOnly Property AllowFilePublication As Boolean Implements IRegisteredServer.AllowFilePublication
        Get
            Return Not Me.IsSydadexServer AndAlso (Me.DirectoryLocation.IsAmazon OrElse Me.DirectoryLocation.IsGitHub)
        End Get
    End Property

    Public Property Name As String Implements IRegisteredServer.Name

    Public Property Catalogs As CatalogDefinition Implements IRegisteredServer.Catalogs

    Public Property Reports As ReportDefinition Implements IRegisteredServer.Reports

    Public Property IsDemo As Boolean Implements IRegisteredServer.IsDemo

#End Region

#Region "Events"

    Public Event Updated As EventHandler

    Public Sub RaiseUpdated()
        RaiseEvent Updated(Me, EventArgs.Empty)
    End Sub

#End Region

#Region "Refresh"

    ''' <summary>
    ''' For a location, the definitions are rebuilt from the directory with Name cleared. The
    ''' timestamp and event follow, just as on the server path.
    ''' </summary>
    Public Sub RefreshCatalogsDefinitions()
        If Me.IsSydadexServer Then
            RefreshSydadexServerItems(RegisteredServerItemKind.Catalog)
        Else
            Me.Catalogs = New CatalogDefinition(Me.DirectoryLocation) With {.Name = Nothing}
            Me.LastTimeCatalogsUpdated = Date.Now
            RaiseUpdated()
        End If
    End Sub

    Public Sub RefreshReportsDefinitions()
        If Me.IsSydadexServer Then
            RefreshSydadexServerItems(RegisteredServerItemKind.Report)
        Else
            Me.Reports = New ReportDefinition(Me.DirectoryLocation) With {.Name = Nothing}
            Me.LastTimeReportsUpdated = Date.Now
            RaiseUpdated()
        End If
    End Sub

    ''' <summary>
    ''' If the URI yields no analysis info, nothing changes. No timestamp is written and no event is
    ''' raised, so the Need flags keep their previous value. Name is overwritten only when the
    ''' server supplies one, and only the requested kind is reloaded.
    ''' </summary>
    Private Sub RefreshSydadexServerItems(ByVal itemKind As RegisteredServerItemKind)
        Dim serv As SydadexServerAnalysisInfo = ExtensionesDeUri.SydadexServerDeUri(Me.ServerUri, True)
        If serv Is Nothing Then Exit Sub
        If serv.Name IsNot Nothing Then Me.Name = serv.Name
        If itemKind = RegisteredServerItemKind.Catalog Then
            Me.Catalogs = ExtensionesDeUri.SydadexDeserialize(Of CatalogDefinition)(serv.CatalogsUrl)
            Me.LastTimeCatalogsUpdated = Date.Now
        Else
            Me.Reports = ExtensionesDeUri.SydadexDeserialize(Of ReportDefinition)(serv.ReportsUrl)
            Me.LastTimeReportsUpdated = Date.Now
        End If
        RaiseUpdated()
    End Sub

    ''' <summary>
    ''' Catalogs are refreshed before reports, and each step raises Updated separately, so
    ''' subscribers can see two events.
    ''' </summary>
    Public Sub RefreshCatalogsAndReports()
        RefreshCatalogsDefinitions()
        RefreshReportsDefinitions()
    End Sub

    Public Sub RefreshServerItems(ByVal itemKind As RegisteredServerItemKind)
        If itemKind = RegisteredServerItemKind.Catalog Then
            RefreshCatalogsDefinitions()
        Else
            RefreshReportsDefinitions()
        End If
    End Sub

    ''' <summary>
    ''' Refreshes synchronously on the calling thread, then calls Config.Common.Save.
    ''' </summary>
    Public Sub RefreshServerItemsAndSave(ByVal itemKind As RegisteredServerItemKind)
        RefreshServerItems(itemKind)
        Config.Common.Save()
    End Sub

#End Region

#Region "Functions"

    ''' <summary>
    ''' Dereferences DirectoryLocation directly, so it is meant for location entries.
    ''' </summary>
    Public Function GetFiles() As IEnumerable(Of IFileLocation)
        Return Me.DirectoryLocation.GetFilesAllDirectories
    End Function

#End Region

#Region "Public Shared"

    ''' <summary>
    ''' Exceptions from construction return Nothing. The refresh goes through CoreModule.Try, and a
    ''' name returned by the server replaces "DEMO".
    ''' </summary>
    Public Shared Function DemoServer() As RegisteredServer
        Try
            Dim serv As New RegisteredServer With {.IsDemo = True, .ServerUri = SydadexServerAnalysisInfo.DemoServerUri}
            serv.Name = "DEMO"
            CoreModule.Try(Sub() serv.RefreshCatalogsAndReports())
            Return serv
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

#Region "Helper classes"

    ''' <summary>
    ''' Matches on Localizator equality. When Catalogs is Nothing, the ?. chain yields Nothing, so
    ''' the result is False.
    ''' </summary>
    Public Function ContainsCatalog(ByVal def As ICatalogDefinition) As Boolean
        Return Me.Catalogs?.AllCatalogs.EmptyIfNull.Where(Function(c) c.Localizator = def.Localizator).FirstOrDefault IsNot Nothing
    End Function

    Public Function ContainsReport(ByVal def As IReportDefinition) As Boolean
        Return Me.Reports?.AllReports.EmptyIfNull.Where(Function(c) c.Localizator = def.Localizator).FirstOrDefault IsNot Nothing
    End Function

#End Region

#Region "Update server configuration"

    ''' <summary>
    ''' Returns True only when the URI or location really changed. On a change it drops the cached
    ''' definitions and their timestamps, so both Need flags become True. Name, display modes and
    ''' IsDemo are kept.
    ''' </summary>
    Public Function UpdateServerConfigurationIfNeeded(ByVal server As RegisteredServer) As Boolean
        If server Is Nothing Then Return False
        If Me.HasSameConfiguration(server) Then Return False
        'Actualizar servidor
        Me.ServerUri = server.ServerUri
        Me.DirectoryLocation = server.DirectoryLocation
        Me.Reports = Nothing
        Me.Catalogs = Nothing
        Me.LastTimeReportsUpdated = Nothing
        Me.LastTimeCatalogsUpdated = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Compares serialized forms rather than references, so separately built but equal URIs or
    ''' locations count as the same configuration.
    ''' </summary>
    Public Function HasSameConfiguration(ByVal server As RegisteredServer) As Boolean
        Return Me.ServerUri.SydadexSerialize = server.ServerUri.SydadexSerialize AndAlso
            Me.DirectoryLocation.SydadexSerialize = server.DirectoryLocation.SydadexSerialize
    End Function

#End Region

#Region "Encrypt"

    ''' <summary>
    ''' Serializes the whole object and then encrypts that text. Decrypt reverses the two steps.
    ''' </summary>
    Public Function Encrypt() As String
        Return Me.SydadexSerialize(Of RegisteredServer)().Encrypt
    End Function

#End Region

#Region "Decrypt"

    ''' <summary>
    ''' A null or empty string gives Nothing. If TryDecrypt yields Nothing, the ?. also returns
    ''' Nothing instead of deserializing.
    ''' </summary>
    Public Shared Function Decrypt(ByVal encrypted As String) As RegisteredServer
        If encrypted.IsNullOrEmpty Then Return Nothing
        Return encrypted.TryDecrypt?.TrySydadexDeserialize(Of RegisteredServer)
    End Function

#End Region

#Region "Refresh async"

    ''' <summary>
    ''' The refresh runs on a serialized copy in Task.Run, so this instance is not modified from the
    ''' worker thread. After the await, the copy's state is deserialized back into Me, and only then
    ''' are Updated and the save triggered.
    ''' </summary>
    Public Async Function RefreshServerItemsAndSaveAsync(ByVal itemKind As RegisteredServerItemKind) As Task
        Dim serv As RegisteredServer = Me.SydadexSerialize.SydadexDeserialize(Of RegisteredServer)
        Await Task.Run(Sub() serv.RefreshServerItems(itemKind))
        serv.SydadexSerialize.SydadexDeserializeInto(Me, Nothing)
        Me.RaiseUpdated()
        Config.Common.Save()
    End Function

#End Region

End Class
