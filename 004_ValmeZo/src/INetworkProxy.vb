''' <summary>
''' Network proxy settings: proxy type, address and port, plus a username, password and domain.
''' </summary>
<Sql.SDL("PROXY", Sql.SerializationModes.Economy)>
Public Interface INetworkProxy
    Property ProxyType As ProxyTypes
    Property Address As String
    Property Username As String
    Property Password As String
    Property Domain As String
    Property Port As Integer
End Interface
