' Edits one registered server in a dialog, either a server reached by address or a directory
' location, depending on RegisteredServerType. The shared Show opens the panel, and
' CreateNewRegisteredServer and Edit update the caller's list only when Show returns True.
' ServerEnvironment is chosen in the constructor and supplies the network credentials that
' CurrentServerCredentials reads and that the credential commands change. Verificar and
' ShowContent work on a new RegisteredServer copied from the bound fields, so the server being
' edited is not touched until the changes are saved.
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
Imports System.Windows
Namespace Paneles
Public Class PanelRegisteredServer : Inherits PanelBase

#Region "Propiedades ModelBinding"
    ''' <summary>
    ''' Path del servidor en forma de cadena, necesario para el ModelBinding
    ''' </summary>
    Public Property StringServerUri As String

    <ModelProperty>
    Public Property Name As String

    <ModelProperty>
    Public Property DirectoryLocation As IDirectoryLocation

    <ModelProperty>
    Public Property ServerUri As Uri
        Get
            ' StringServerUri is the stored state and the Uri is rebuilt from it on every read, so
            ' whatever text the field holds decides what the other members see as the address.
            Return StringServerUri?.TryToUri()
        End Get
        Set(value As Uri)
            StringServerUri = value?.ToString
        End Set
    End Property

    <ModelProperty>
    Public Property RegisteredServerType As RegisteredServerType

    ''' <summary>
    ''' Obtiene las credenciales del servidor actual
    ''' </summary>
    Public ReadOnly Property CurrentServerCredentials As HostNetworkCredentials
        Get
            If ServerUri.IsWellFormedAbsoluteUri Then
                Return ServerEnvironment?.NetworkCredentials?.EmptyIfNull?.FirstOrDefault(Function(credentials) credentials?.Host?.Host.EsEquivalente(ServerUri.Host))
            End If

            Return Nothing
        End Get
    End Property

    Public ReadOnly Property IsNameEnabled As Boolean
        Get
            ' Name is locked for Sydadex servers, because Verificar fills it in from the server.
            Return Not Me.IsSydadexServer
        End Get
    End Property

    Public ReadOnly Property IsSydadexServer As Boolean
        Get
            Return RegisteredServerType = RegisteredServerType.Server
        End Get
    End Property

    ''' <summary>
    ''' The address field shows only for a Sydadex server, the directory only for the other types
    ''' (the one GuardarCambios keeps).
    ''' </summary>
    Public ReadOnly Property VisibleIfSydadexServerType As Visibility
        Get
            Return If(IsSydadexServer, Visibility.Visible, Visibility.Collapsed)
        End Get
    End Property

    Public ReadOnly Property VisibleIfLocalType As Visibility
        Get
            Return If(IsSydadexServer, Visibility.Collapsed, Visibility.Visible)
        End Get
    End Property
#End Region


    Private Sub New(servidor As RegisteredServer, environment As IEngineContext)
        MyBase.New(Literals.Server)
        ' Uses the environment passed in, or the global Config.Environment if none was given.
        ServerEnvironment = ValmeZo.ExtensionesDeEnumerable.FirstNotNull({environment, Config.Environment})

        EstablecerViewModel(servidor, False)
        InitializeComponent()

        StartSize = New Size(450, MinHeight)
        IsHeightSizable = False
        AcceptIconVisible = False
    End Sub


    Private ServerEnvironment As IEngineContext

    Public Property VerificarCommand As New Comando(AddressOf Verificar)

    Private Sub Verificar()
        ' Config.Environment is switched to this panel's environment for the refresh and restored
        ' in Finally, so a failed connection still leaves the global setting as it was.
        Dim previousEnvironment = Config.Environment
        Try
            Config.Environment = ServerEnvironment
            Dim servidor As New RegisteredServer With {
                .DirectoryLocation = DirectoryLocation,
                .ServerUri = ServerUri,
                .RegisteredServerType = RegisteredServerType
            }

            servidor.RefreshCatalogsAndReports()
            ' Name is copied back only when the server reported a non-empty name, so a typed name
            ' is not blanked.
            If servidor.Name?.IsNotNullOrEmpty Then
                Name = servidor.Name
            End If
            UserInteraction.Box(Literals.TheConnectionToSydadexServerHasBeenEstablishedSuccessfully)
        Catch ex As Exception
            UserInteraction.Box(Literals.TheConnectionToTheServerHasFailed, ex)
        Finally
            Config.Environment = previousEnvironment
        End Try
    End Sub

    ''' <summary>
    ''' Enabled only for the Location type.
    ''' </summary>
    Public ReadOnly Property ShowContentCommand As New Comando(AddressOf ShowContent, Function() RegisteredServerType = RegisteredServerType.Location)

    Private Sub ShowContent()
        PanelRegisteredServerExplorer.Show(New RegisteredServer() With {
            .Name = Name,
            .DirectoryLocation = DirectoryLocation,
            .ServerUri = ServerUri,
            .RegisteredServerType = RegisteredServerType
        })
    End Sub

    Public ReadOnly Property ConfigureCredentialsCommand As New Comando(AddressOf ConfigureCredentials, Function() RegisteredServerType = RegisteredServerType.Server AndAlso ServerUri.IsWellFormedAbsoluteUri)

    Private Sub ConfigureCredentials()
        Dim credentials = Me.CurrentServerCredentials
        ' With no stored credential for this host, a new one is created for the current address.
        ' It joins the list only if the credential dialog is accepted.
        If credentials Is Nothing Then credentials = New HostNetworkCredentials() With {.Host = ServerUri}
        If PanelNetworkCredential.Show(credentials) Then
            Dim networkCredentials = (ServerEnvironment?.NetworkCredentials).EmptyIfNull()
            ' An existing credential is edited in place and is already in the list, so only a new
            ' one is appended.
            If Not networkCredentials.Contains(credentials) Then networkCredentials = networkCredentials.Concat({credentials}).ToList()

            ' When no environment exists at all, a new one is created and becomes both the global
            ' and this panel's environment, so the credentials have somewhere to live.
            If ServerEnvironment Is Nothing AndAlso Config.Environment Is Nothing Then
                Config.Environment = New EngineContext
                ServerEnvironment = Config.Environment
            End If

            ServerEnvironment.NetworkCredentials = networkCredentials
        End If
    End Sub

    Public ReadOnly Property DeleteCredentialsCommand As New Comando(AddressOf DeleteCredentials, Function() RegisteredServerType = RegisteredServerType.Server AndAlso ServerUri.IsWellFormedAbsoluteUri)

    Private Sub DeleteCredentials()
        Dim credentialsToDelete = CurrentServerCredentials
        If credentialsToDelete IsNot Nothing Then
            ' Rebuilds the list without the matching entry, comparing by reference.
            ServerEnvironment.NetworkCredentials = ServerEnvironment.NetworkCredentials.Where(Function(cred) cred IsNot credentialsToDelete).ToList()
        End If
    End Sub

    Public Overrides Function GuardarCambios() As Boolean
        ' Clears the field the chosen type does not use, so a saved server keeps either an address
        ' or a directory, never both.
        If RegisteredServerType = RegisteredServerType.Server Then
            DirectoryLocation = Nothing
        Else
            ServerUri = Nothing
        End If
        Return MyBase.GuardarCambios()
    End Function

    Public Shared Function CreateNewRegisteredServer(ByVal collection As IList(Of RegisteredServer)) As Boolean
        Return CreateNewRegisteredServer(collection, Nothing)
    End Function

    Public Shared Function CreateNewRegisteredServer(ByVal collection As IList(Of RegisteredServer), environment As IEngineContext) As Boolean
        Dim itemToAdd As New RegisteredServer
        If Show(itemToAdd, environment) Then
            collection.Add(itemToAdd)
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function Show(server As RegisteredServer, environment As IEngineContext) As Boolean
        Return VentanaBase.MostrarVentana(New PanelRegisteredServer(server, environment))
    End Function

    Public Shared Function Edit(def As RegisteredServer, collection As IList(Of RegisteredServer), environment As IEngineContext) As Boolean
        If Show(def, environment) Then
            ' The edited item is removed and inserted again at the same index, so it keeps its
            ' position while the list sees it change.
            Dim indexOfEditedStep = collection.IndexOf(def)
            collection.Remove(def)
            collection.Insert(indexOfEditedStep, def)
            Return True
        Else
            Return False
        End If
    End Function

End Class
End Namespace
