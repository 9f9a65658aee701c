Imports ValmeZo
Imports ValmeZo.Language

Namespace Reports
Partial Public Class PanelSeleccionCatalogo

    ''' <summary>
    ''' The constructor the others chain to: catalogs come from the recent list (filtered by FilterText) or
    ''' from a registered server; <paramref name="catalogDefinition"/> starts selected (with its server,
    ''' when a registered server lists it); new cubes can be made only when <paramref name="allowCubes"/>;
    ''' <paramref name="catalogGuid"/> limits the server lists to that catalog.
    ''' </summary>
    Sub New(catalogDefinition As CatalogDefinition, allowCubes As Boolean, catalogGuid As String)
        MyBase.New(Literals.Catalog)
        ' The command must exist before CatalogDefinitionSeleccionado is set, which re-queries it.
        SelectNewCubeCommand = New Comando(AddressOf SelectNewCube, Function() allowCubes AndAlso SelectedCatalogLocation IsNot Nothing)
        SeleccionarLocalCommand = New Comando(AddressOf SeleccionarLocal)
        CatalogGuidFilter = catalogGuid
        RegisteredServers = Config.Common.Servers
        _CatalogosRecientes = RecentCatalog.RecentlyUsedCatalogs().OrderByDescending(Function(rc) rc.Date).ToList
        RecentCollectionView = CType(CollectionViewSource.GetDefaultView(_CatalogosRecientes), CollectionView)
        RecentCollectionView.Filter = AddressOf FilterRecent

        InitializeComponent()

        If catalogDefinition IsNot Nothing Then
            ' The server goes first: choosing a server clears the selected catalog.
            SelectedServer = RegisteredServers.EmptyIfNull.FirstOrDefault(Function(rs) rs.ContainsCatalog(catalogDefinition))
            CatalogDefinitionSeleccionado = catalogDefinition
        End If

        AddHandler Loaded, Sub() OnPanelLoaded()
        ' One delegate for both, so that RemoveHandler finds the one AddHandler attached.
        Dim configurationChangedHandler As EventHandler = Sub(sender, e) OnCommonConfigurationChanged()
        AddHandler CommonConfiguration.ConfigurationChanged, configurationChangedHandler
        AddHandler Unloaded, Sub() RemoveHandler CommonConfiguration.ConfigurationChanged, configurationChangedHandler

        DataContext = New Clon(Me)
        StartSize = New System.Windows.Size(600, 450)
        AcceptIconVisible = False
    End Sub

End Class
End Namespace
