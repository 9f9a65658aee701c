' Dialog panel that lets the user pick a report catalog, from a registered server or from a local
' metadata file, and then loads it. The property setters keep the server, the view mode and the
' catalog selection consistent with each other. Choosing a server switches to the Server view and
' clears the catalog. Switching to the Local view drops the server. Every catalog selection is
' checked against the definitions the registered servers list, so a path a server knows resolves
' to that server's definition. On acceptance the selected file is deserialized and must turn out
' to be a common catalog; holding Ctrl instead runs the new-cube command.
Imports System.ComponentModel
Imports System.Windows.Data
Imports System.Windows.Input
Imports Sydadex
Imports ValmeZo
Imports ValmeZo.Customization
Imports ValmeZo.Language
Imports Sydadex.Sql
Imports DorsaVel.Controls
Imports DorsaVel.Paneles
Imports DevExpress.Xpf.Ribbon

Namespace Reports

Partial Public Class PanelSeleccionCatalogo
    Inherits PanelBase

    Friend WithEvents RibbonTabInicio As RibbonPage
    Friend WithEvents ControlServidorRegistrado As ControlRegisteredServerItems

    Dim RecentCollectionView As CollectionView

    Public Property FilterText As String
        Get
            Return _FilterText
        End Get
        Set(value As String)
            _FilterText = value
            ' Re-runs the recent-catalog filter with the new text, so this setter needs
            ' RecentCollectionView to exist already.
            RecentCollectionView.Refresh()
        End Set
    End Property
    Dim _FilterText As String

    Public Property VistaSeleccionada As VistasSeleccionCatalogo
        Get
            Return _VistaSeleccionada
        End Get
        Set(value As VistasSeleccionCatalogo)
            ' The backing field is stored before the server is cleared. SelectedServer's setter
            ' only changes the view when it is not already Local, so this order stops the two
            ' setters from calling each other without end.
            _VistaSeleccionada = value

            ' Before the panel is loaded the server is kept, so a server assigned up front
            ' survives until OnPanelLoaded puts the view back to Server.
            If IsLoaded AndAlso value = VistasSeleccionCatalogo.Local Then
                SelectedServer = Nothing
            End If
        End Set
    End Property
    Dim _VistaSeleccionada As VistasSeleccionCatalogo

    Public Property RegisteredServers As IEnumerable(Of RegisteredServer)
        Get
            Return _RegisteredServers
        End Get
        Set(value As IEnumerable(Of RegisteredServer))
            _RegisteredServers = value
        End Set
    End Property
    Dim _RegisteredServers As IEnumerable(Of RegisteredServer)

    Public ReadOnly Property CatalogosRecientes As IEnumerable(Of RecentCatalog)
        Get
            Return _CatalogosRecientes
        End Get
    End Property
    Dim _CatalogosRecientes As IEnumerable(Of RecentCatalog)

    Public Property SelectedServer As RegisteredServer
        Get
            Return _SelectedServer
        End Get
        Set(value As RegisteredServer)
            ' A server forces the Server view. Clearing the server falls back to Local only when
            ' another view is active, which ends the re-entry that comes from VistaSeleccionada.
            If value IsNot Nothing Then
                Me.VistaSeleccionada = VistasSeleccionCatalogo.Server
            ElseIf VistaSeleccionada <> VistasSeleccionCatalogo.Local Then
                Me.VistaSeleccionada = VistasSeleccionCatalogo.Local
            End If

            _SelectedServer = value
            ' Any change of server discards the chosen catalog, so a catalog picked under one
            ' server is never carried over after switching.
            CatalogDefinitionSeleccionado = Nothing
        End Set
    End Property
    Dim _SelectedServer As RegisteredServer

    Public Property DisplayCatalogPath As String
        Get
            Return CatalogDefinitionSeleccionado?.Localizator()
        End Get
        Set(value As String)
            ' A path entered as text goes through SelectedCatalogLocation, so it gets the same
            ' server matching as any other selection.
            SelectedCatalogLocation = value.ToFileLocation
        End Set
    End Property

    Public Property SelectedCatalogLocation As IReadableFileLocation
        Get
            Return CatalogDefinitionSeleccionado?.Location
        End Get
        Set(value As IReadableFileLocation)
            ' Nothing clears the selection. Any other location is wrapped in a new
            ' CatalogDefinition, which the CatalogDefinitionSeleccionado setter may then swap out.
            If value IsNot Nothing Then
                CatalogDefinitionSeleccionado = New CatalogDefinition(value)
            Else
                CatalogDefinitionSeleccionado = Nothing
            End If
        End Set
    End Property

    Public Property CatalogDefinitionSeleccionado As CatalogDefinition
        Get
            Return _SelectedCatalogDefinition
        End Get
        Set(value As CatalogDefinition)
            If value IsNot Nothing Then
                ' If a registered server lists a definition with the same Localizator, that
                ' server's definition is stored. Otherwise the given value is kept as it is.
                Dim fileCatDef As CatalogDefinition = CatalogDefinitionFromCatalogPath(value.Localizator())
                value = {fileCatDef, value}.FirstNotNull()
            End If

            _SelectedCatalogDefinition = value

            ' Whether the new-cube command can run depends on the selection, so its bound controls
            ' are told to check it again.
            SelectNewCubeCommand.RaiseCanExecuteChanged()
        End Set
    End Property
    Dim _SelectedCatalogDefinition As CatalogDefinition

    Public Property CatalogGuidFilter As String
        Get
            Return _CatalogGuidFilter
        End Get
        Set
            _CatalogGuidFilter = value
        End Set
    End Property
    Dim _CatalogGuidFilter As String

    ''' <summary>
    ''' Walks the registered servers in order and returns the first catalog definition whose
    ''' Localizator equals the path. An empty or Nothing path, or a path with no match, gives
    ''' Nothing.
    ''' </summary>
    Private Function CatalogDefinitionFromCatalogPath(catPath As String) As CatalogDefinition
        If catPath.IsNotNullOrEmpty() Then
            For Each rs As RegisteredServer In RegisteredServers
                ' Servers that have no catalog list are skipped.
                If rs.Catalogs IsNot Nothing Then
                    For Each cd As ICatalogDefinition In rs.Catalogs.AllCatalogs()
                        If cd.Localizator = catPath Then
                            Return cd
                        End If
                    Next
                End If
            Next
        End If

        Return Nothing
    End Function

    Private ReadOnly SelectNewCubeCommand As Comando

    Sub New()
        Me.New(Nothing, True, Nothing)
    End Sub

    Sub New(allowCubes As Boolean)
        Me.New(Nothing, allowCubes, Nothing)
    End Sub

    Sub New(catalogDefinition As CatalogDefinition, catalogGuid As String)
        Me.New(catalogDefinition, True, catalogGuid)
    End Sub

    Sub New(catalogPath As IReadableFileLocation, catalogGuid As String)
        Me.New(catalogPath.ToCatalogDefinition(), True, catalogGuid)
    End Sub

    ''' <summary>
    ''' A server set before loading restores the Server view. Bindings are then refreshed because
    ''' the view and server setters raise no change notifications themselves.
    ''' </summary>
    Private Sub OnPanelLoaded()
        If SelectedServer IsNot Nothing Then
            Me.VistaSeleccionada = VistasSeleccionCatalogo.Server
            Me.NotifySomePropertiesMightHaveChanged()
        End If
    End Sub

    ''' <summary>
    ''' Filter for recent catalogs. An empty filter keeps every item; otherwise an item stays when
    ''' its location's Localizator contains the text, ignoring case, so "ventas" matches a path
    ''' containing "VENTAS".
    ''' </summary>
    Private Function FilterRecent(recent As Object) As Boolean
        If FilterText.IsNullOrEmpty() Then
            Return True
        End If

        Dim rc As RecentCatalog = CType(recent, RecentCatalog)
        Return rc.Location.Localizator.IndexOf(FilterText, StringComparison.OrdinalIgnoreCase) >= 0
    End Function

    Private Sub SelectNewCube()
        ' Builds an empty cube whose source is the selected catalog location, then accepts the
        ' panel. Once Cube is set, GuardarCambios returns True before any catalog is read.
        Dim cube As New Common.Cube()
        cube.SourceCatalogLocation = SelectedCatalogLocation.SydadexClone()
        Me.Cube = cube

        Me.Aceptar()
    End Sub

    Public Property Cube As Cube
    Public Property Catalog As ICommonCatalog

    Public Overrides Function GuardarCambios() As Boolean
        ' A directory is rejected in the same way as having no selection.
        If CatalogDefinitionSeleccionado Is Nothing OrElse CatalogDefinitionSeleccionado.IsDirectory() Then
            UserInteraction.Box(Literals.SelectACatalogWithWhichToBuildYourReport)
            Return False
        End If

        If Cube IsNot Nothing Then
            Return True
        End If

        ' With Ctrl held, the new-cube command runs instead of loading the catalog, and this save
        ' attempt returns False.
        If Device.IsControlKeyDown And Cube Is Nothing Then
            SelectNewCubeCommand.Execute()
            Return False
        End If

        Try
            ' The wait cursor is reset both after the read and in the Catch block, so a failed
            ' read does not leave it showing.
            Mouse.OverrideCursor = Cursors.Wait
            ' The file text is deserialized as Object so the branches below can tell catalogs,
            ' cubes and any other type apart.
            Dim objetoDeserializado As Object = CType(CatalogDefinitionSeleccionado, ServerFileDefinition).ReadAllText.SydadexDeserialize(Of Object)
            Mouse.OverrideCursor = Nothing

            If objetoDeserializado Is Nothing Then
                UserInteraction.Box(Literals.NoCatalogFoundOnTheSpecifiedRoute)
                Return False
            ElseIf TypeOf objetoDeserializado Is ICommonCatalog Then
                Me.Catalog = CType(objetoDeserializado, ICommonCatalog)

                ' Only a common catalog is accepted. Before it is kept, its unauthorized business
                ' items are removed.
                Me.Catalog.RemoveUnauthorizedBusinessItems()
            ElseIf TypeOf objetoDeserializado Is ICube Then
                UserInteraction.Box(Literals.ReportsFromCubesAreNotYetAvailable)
                Return False
            Else
                UserInteraction.Box(String.Format(Literals.TheObjectTypeParameterBetweenQuotesNotValidSource, objetoDeserializado.GetType.FullName))
                Return False
            End If

            Return True
        Catch exc As Exception
            Mouse.OverrideCursor = Nothing
            UserInteraction.Box(Literals.ItWasNotPossibleToUseThisCatalog, exc)
            Return False
        End Try
    End Function

    Public Shared Function Show() As IReadableFileLocation
        Return Show(Nothing)
    End Function

    ''' <summary>
    ''' Returns the chosen location when the panel is accepted, and gives back the starting path
    ''' when it is cancelled.
    ''' </summary>
    Public Shared Function Show(defaultSelectedPath As IReadableFileLocation) As IReadableFileLocation
        Dim p As New PanelSeleccionCatalogo(defaultSelectedPath, Nothing)

        If VentanaBase.MostrarVentana(p) Then
            Return p.SelectedCatalogLocation
        Else
            Return defaultSelectedPath
        End If
    End Function

    Public Property SeleccionarLocalCommand As Comando

    Public Sub SeleccionarLocal()
        Dim fs As IO.FileInfo

        Dim visor As New Wpf.OpenFileDialogOptions

        ' The dialog is limited to metadata files. A cancelled dialog yields Nothing, which leaves
        ' the current selection unchanged.
        visor.Extensions = {FileExtensions.metadata}
        fs = OpenFileDialog.SelectFile(visor)

        If fs IsNot Nothing Then
            SelectedCatalogLocation = New FileLocation(fs)
        End If
    End Sub

    ''' <summary>
    ''' The server item argument is ignored; the definition that is already selected is the one
    ''' opened.
    ''' </summary>
    Private Sub Catalogo_Open(serverItem As IFileDefinition)
        Catalogo_Open()
    End Sub

    Private Sub Catalogo_Open()
        ' Opening with nothing selected does nothing.
        If Me.CatalogDefinitionSeleccionado Is Nothing Then
            Return
        End If

        Me.Aceptar()
    End Sub

    Private Sub OnCommonConfigurationChanged()
        ' Reloads the server list from the common configuration and refreshes bindings, since
        ' RegisteredServers raises no notification of its own.
        Me.RegisteredServers = Config.Common.Servers
        Me.NotifySomePropertiesMightHaveChanged()
    End Sub


End Class

End Namespace
