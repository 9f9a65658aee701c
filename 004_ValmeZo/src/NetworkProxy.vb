Imports System.Net

Public Class NetworkProxy
  Implements INetworkProxy


  ''' <summary>
  ''' New instances start as Auto, and Address starts non-empty.
  ''' </summary>
  Public Sub New()
    Me.ProxyType = ProxyTypes.Auto
    Me.Address = "http://1.2.3.4"
  End Sub

#Region "Implementación de INetworkProxy"

  Public Property ProxyType() As ProxyTypes Implements INetworkProxy.ProxyType

  Public Property Address() As String Implements INetworkProxy.Address

  Public Property Username() As String Implements INetworkProxy.Username

  Public Property Password() As String Implements INetworkProxy.Password

  Public Property Domain() As String Implements INetworkProxy.Domain

  Public Property Port() As Integer Implements INetworkProxy.Port

#End Region


#Region "Configuración de Proxy"
  ''' <summary>
  ''' Punto en el que se lee la configuración del proxy y en la que se asigna la propiedad Proxy del WebRequest, en el que va el usuario,
  ''' contraseña...
  ''' </summary>
  ''' <remarks></remarks>
  Public Shared Sub ConfigureProxy()
    ' A missing proxy configuration is treated the same as SystemDefault.
    With Config.Common.Environment?.Proxy
      If .IsNull OrElse .ProxyType = ProxyTypes.Auto Then
        'Proxy del sistema:
        WebRequest.DefaultWebProxy = WebRequest.GetSystemWebProxy
      ElseIf .ProxyType = ProxyTypes.Proxy Then
        Dim direccion = .Address & ":" & .Port
        ' If the address is malformed, the previous DefaultWebProxy stays in place, without
        ' the credentials below.
        If Uri.IsWellFormedUriString(direccion, UriKind.Absolute) Then
          ' True is BypassOnLocal, so local addresses skip the proxy.
          WebRequest.DefaultWebProxy = New WebProxy(direccion, True)
          WebRequest.DefaultWebProxy.Credentials = New NetworkCredential(.Username, .Password, .Domain)
        End If
      Else
        'Sin proxy:
        WebRequest.DefaultWebProxy = Nothing
      End If
    End With
    ' Applies in every branch: request bodies are sent without waiting for a 100-Continue reply.
    ServicePointManager.Expect100Continue = False
  End Sub


  ''' <summary>
  ''' Devuelve la dirección URI de el proxy que se está utilizando
  ''' </summary>
  ''' <returns>La URI del proxy que se va a usar</returns>
  ''' <remarks></remarks>
  Public Shared Function CurrentProxyDescription() As String
    With Config.Common.Environment?.Proxy
      If .IsNull OrElse .ProxyType = ProxyTypes.Auto Then
        Dim u = SydadexServerAnalysisInfo.DemoServerUri
        Dim proxy As Uri = Nothing
        If WebRequest.DefaultWebProxy IsNot Nothing Then proxy = WebRequest.DefaultWebProxy.GetProxy(u)
        ' GetProxy returns the destination itself when the proxy is bypassed, so an equal URI
        ' means no proxy.
        If proxy Is Nothing OrElse proxy.Equals(u) Then
          Return Language.Literals.WithoutProxy
        Else
          Return proxy.AbsoluteUri
        End If
      ElseIf .ProxyType = ProxyTypes.Proxy Then
        ' Only the configured address is reported, without the port.
        Return .Address
      Else
        Return Language.Literals.WithoutProxy
      End If
    End With
  End Function

#End Region

End Class
