' Dialog for editing a network proxy. The public parameterless Show edits the environment's proxy
' and saves the common configuration on accept. Show(proxy) edits the given proxy without saving
' anything.
Imports ValmeZo
Imports System.Windows
Namespace Paneles
Public Class PanelProxy
    Inherits PanelBase

    Private Sub New(proxy As INetworkProxy, saveOnClose As Boolean)
        MyBase.New(ValmeZo.Language.Literals.NetworkConfiguration)
        InitializeComponent()
        Me.SaveOnClose = saveOnClose
        Me.Proxy = proxy
        DataContext = New Clon(Me)
        ' The width is fixed at 516, the height at MinHeight, and neither can be resized.
        StartSize = New Size(516, MinHeight)
        IsHeightSizable = False
        IsWidthSizable = False
    End Sub

#Region "Proxy"

    Public Property Proxy As INetworkProxy

    Private ReadOnly SaveOnClose As Boolean
#End Region

    Public Shared Function Show() As Boolean
        Return Show(Config.Common.Environment?.Proxy, True)
    End Function

    Public Shared Function Show(proxy As INetworkProxy) As Boolean
        Return VentanaBase.MostrarVentana(New PanelProxy(proxy, False))
    End Function

    Private Shared Function Show(proxy As INetworkProxy, saveOnClose As Boolean) As Boolean
        Return VentanaBase.MostrarVentana(New PanelProxy(proxy, saveOnClose))
    End Function

    Public Overrides Function GuardarCambios() As Boolean
        If SaveOnClose Then
            ' The edited proxy replaces the environment's proxy before the configuration is saved.
            Config.Common.Environment.Proxy = Me.Proxy
            Config.Common.Save()
        End If
        ' Always accepts, whether or not anything was saved.
        Return True
    End Function
End Class
End Namespace
