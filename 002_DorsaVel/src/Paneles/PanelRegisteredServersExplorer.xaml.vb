' Lists the registered servers, leaving out demo servers and Sydadex servers, in a window that
' closes with OK and has no Cancel button. The list is rebuilt every time the common configuration
' changes.
Imports ValmeZo
Imports ValmeZo.Language
Imports System.Windows
Namespace Paneles
Partial Public Class PanelRegisteredServersExplorer : Inherits PanelBase

    Public Property SelectedServer As RegisteredServer
    Public Property Servers As IEnumerable(Of RegisteredServer)

    Private Sub New()
        MyBase.New(Literals.ServerExplorer)
        InitializeComponent()
        UpdateServers()
        DataContext = New Clon(Me)

        StartSize = New Size(500, 550)
        AcceptIconVisible = False
        MostrarBtnCancelar = False
        BtnAceptarSoloCierra = True

        ' Subscribed here, removed on Unloaded and added again on Loaded. Removing first on Loaded
        ' stops the handler from being attached twice when the first Loaded follows this
        ' subscription.
        AddHandler CommonConfiguration.ConfigurationChanged, AddressOf OnCommonConfigurationChanged
        AddHandler Unloaded, Sub() RemoveHandler CommonConfiguration.ConfigurationChanged, AddressOf OnCommonConfigurationChanged
        AddHandler Loaded, Sub()
                               RemoveHandler CommonConfiguration.ConfigurationChanged, AddressOf OnCommonConfigurationChanged
                               AddHandler CommonConfiguration.ConfigurationChanged, AddressOf OnCommonConfigurationChanged
                           End Sub
    End Sub

    Private Sub UpdateServers()
        Dim tmpSelectedServer = SelectedServer
        ' Demo and Sydadex servers cannot be browsed here.
        Servers = New GenericCollectionView(Of RegisteredServer)(Config.Servers) With {.Filter = Function(rs) Not rs.IsDemo AndAlso Not rs.IsSydadexServer}
        ' The selection is found again by name in the new view, because the view holds different
        ' items. If no name matches, the selection becomes Nothing.
        If tmpSelectedServer IsNot Nothing Then SelectedServer = Servers.FirstOrDefault(Function(s) s.Name = tmpSelectedServer?.Name)
    End Sub

    Private Sub OnCommonConfigurationChanged()
        UpdateServers()
        Me.NotifySomePropertiesMightHaveChanged()
    End Sub

    Public Shared Sub Show()
        If Config.Servers.Count = 0 Then
            UserInteraction.Box(Literals.NoServersHaveBeenRegistered)
        Else
            VentanaBase.MostrarVentana(New PanelRegisteredServersExplorer)
        End If
    End Sub

End Class
End Namespace
