' Validates tokens issued for a Firebase project against Google's published signing keys. When the
' first check fails, it clears the cached public key and checks once more.
Imports Sydadex.Sql

Public Class FirebaseAuthenticationIssuer
    Inherits AuthenticationIssuer

    Private Const PublicUrl As String = "https://www.googleapis.com/service_accounts/v1/jwk/securetoken@system.gserviceaccount.com"
    Public Sub New(projectId As String)
        MyBase.New($"https://securetoken.google.com/{projectId}", PublicUrl.ToUri)
    End Sub

    Public Overrides Function IsValid(token As String) As Boolean
        If MyBase.IsValid(token) Then Return True
        _PublicKey = Nothing

        Return MyBase.IsValid(token)
    End Function
End Class
