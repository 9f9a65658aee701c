' Holds the shared application settings: data connections, registered servers, interface language,
' engine environment and the auto-update flag. Save writes the object to the common configuration
' file, then runs Init to reapply network credentials and the proxy, then raises the shared
' ConfigurationChanged event. Setting Language pushes the matching culture onto the current
' thread, and setting Environment rebuilds the host-to-credential map. Calendas project data can
' add or update registered servers, and the file is saved only if something changed.
Imports Sydadex.API.Calendas
Imports ValmeZo.Language.Literals
Imports Sydadex.DatasetDefinition
Imports Sydadex.Sql

Public Class CommonConfiguration
    Implements ICommonConfiguration

    Public Shared Event ConfigurationChanged As EventHandler

    Private _Connections As IEnumerable(Of IDataSource)
    Public Property Connections As IEnumerable(Of IDataSource) Implements ICommonConfiguration.Connections
        Get
            ' Readers get EmptyIfNull of the stored value, so the backing field itself may stay
            ' Nothing until something is assigned.
            Return _Connections.EmptyIfNull
        End Get
        Set(value As IEnumerable(Of IDataSource))
            _Connections = value
        End Set
    End Property

    Private _Servers As IEnumerable(Of RegisteredServer)
    Public Property Servers As IEnumerable(Of RegisteredServer) Implements ICommonConfiguration.Servers
        Get
            ' The getter writes back a null-free list, so the null scan only costs a copy once
            ' until a list containing nulls is assigned again.
            If _Servers IsNot Nothing AndAlso _Servers.ContainsNull Then
                _Servers = _Servers.SkipNulls.ToList
            End If

            Return _Servers.EmptyIfNull
        End Get
        Set(value As IEnumerable(Of RegisteredServer))
            _Servers = value
        End Set
    End Property

    <DefaultValue(Languages.SystemLanguage)>
    Public Property Language As Languages Implements ICommonConfiguration.Language
        Get
            Return _InterfaceLanguage
        End Get
        Set(value As Languages)
            _InterfaceLanguage = value

            ' Every assignment, including one made through InterfaceLanguage, changes the thread's
            ' UI culture at once, not only on Save.
            RefreshThreadLanguage()
        End Set
    End Property
    Private _InterfaceLanguage As Languages
    ''' <summary>
    ''' The name the options panel edits Language under.
    ''' </summary>
    <NoSerialize>
    Public Property InterfaceLanguage As Languages
        Get
            Return Language
        End Get
        Set(value As Languages)
            Language = value
        End Set
    End Property

    Public ReadOnly Property CultureInfo As Globalization.CultureInfo
        Get
            ' SystemLanguage falls back to the system culture; any other value is turned into a
            ' culture through its CodeAttribute.
            If Language = Languages.SystemLanguage Then
                Return CurrentThread.SystemCulture
            Else
                Return Language.CodeAttribute.ToCultureInfo
            End If
        End Get
    End Property

    Public Property DefaultCubeConnection As DatasourceSqlServer Implements ICommonConfiguration.DefaultCubeConnection

    Public Property DefaultScanner As String Implements ICommonConfiguration.DefaultScanner

    Public Property LocalCubesFolder As IO.DirectoryInfo Implements ICommonConfiguration.LocalCubesFolder

    Public Property Environment As IEngineContext Implements ICommonConfiguration.Environment
        Get
            ' Created lazily, so this getter never returns Nothing; SetNetworkCredentials reading
            ' Environment may therefore create a default EngineContext.
            If _Environment Is Nothing Then
                _Environment = New EngineContext
            End If

            Return _Environment
        End Get
        Set(value As IEngineContext)
            _Environment = value

            SetNetworkCredentials()
        End Set
    End Property
    Private _Environment As IEngineContext

    Public Property AutoUpdate As Boolean = True Implements ICommonConfiguration.AutoUpdate

    Private IsInitialized As Boolean
    Public Sub Save()
        ' If SaveObject throws, the error is wrapped in SaveConfigException and neither Init nor
        ' the ConfigurationChanged event runs.
        Dim f = Files.CommonConfiguration

        Try
            f.SaveObject(Of ICommonConfiguration)(Me)
        Catch ex As Exception
            Throw New SaveConfigException(f, ex)
        End Try

        Init()

        RaiseEvent ConfigurationChanged(Files.CommonConfiguration, EventArgs.Empty)
    End Sub

    Public Sub Init()
        IsInitialized = True
        SetNetworkCredentials()

        NetworkProxy.ConfigureProxy()
    End Sub

    Public Sub SetNetworkCredentials()
        ' Map from host name to credential; it is rebuilt from scratch on each call, so removed
        ' entries disappear from the provider.
        Dim dic As New StringDictionary(Of Net.NetworkCredential)

        For Each hnc In Environment?.NetworkCredentials.EmptyIfNull.SkipNulls
            Dim Host = hnc?.Host?.Host
            ' Entries without a host or user name are skipped; of two for one host the first counts.
            If Host.IsNotNullOrEmpty AndAlso hnc.Username.IsNotNullOrEmpty Then
                dic.AddIfNotExists(Host, New Net.NetworkCredential(hnc.Username, hnc.Password))
            End If
        Next

        ' When no entry qualifies the provider is set through NullIfEmpty instead of an empty
        ' dictionary.
        Globals.CredentialsProvider = dic.NullIfEmpty
    End Sub

    Public Sub AddConnection(ds As IDataSource)
        ' Adding a connection persists the whole configuration immediately and raises
        ' ConfigurationChanged.
        Connections = Connections.Attach(ds)
        Save()
    End Sub

    Public Function FindServerByName(name As String) As RegisteredServer
        ' Exact name comparison with =; with duplicate names the first registered server wins.
        Return Servers.Where(Function(s) s.Name = name).FirstOrDefault
    End Function

    Public Sub ImportRegisteredServersFromCalendas(calendasData As HomeData)
        Dim updated = False

        For Each p In (calendasData?.Projects).EmptyIfNull
            ' Projects whose server does not decrypt to an object are skipped.
            Dim server = RegisteredServer.Decrypt(p?.Server)
            If server IsNot Nothing Then
                Dim configServer = FindServerByName(server.Name)

                If configServer Is Nothing Then
                    ' Servers is reassigned before the next project, so a second project with the
                    ' same server name finds this entry and goes through
                    ' UpdateServerConfigurationIfNeeded instead of being added twice.
                    Servers = Servers.ConcatOne(server).ToList
                    updated = True
                ElseIf configServer.UpdateServerConfigurationIfNeeded(server) Then
                    updated = True
                End If
            End If
        Next

        ' One save at the end covers every addition or update, and nothing is written when all
        ' servers were already up to date.
        If updated Then
            Save()
        End If
    End Sub

    Public Sub RefreshThreadLanguage()
        CurrentThread.CurrentUICulture = CultureInfo
    End Sub

End Class
