' Holds a host URI and a user name, and the Password attribute marks it for encrypted
' serialization.
Imports Sydadex.Sql

<SDL("NETWORK CREDENTIALS")>
Public Class HostNetworkCredentials
    Public Property Host As Uri
    Public Property Username As String
    <SerializeEncryptedAttrribute>
    Public Property Password As String
End Class
