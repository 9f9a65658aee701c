' Shared Cognito settings for Calendas: one user pool and a desktop client whose login and logout
' callbacks point to a local loopback URI.
Imports Sydadex.Sql

Public MustInherit Class CalendasUserPool
    Implements Sql.IStatic

    Public Shared ReadOnly Pool As New CognitoUserPool("calendas", "YOUR_USER_POOL_ID")
    Public Shared ReadOnly Property LocalUri As Uri = "http://localhost:34020/".ToUri
    ''' <summary>
    ''' The logout callback is the login URI with "logout/" appended.
    ''' </summary>
    Public Shared ReadOnly Property DesktopApplicationClient As New DesktopCognitoApplicationClient(Pool) With
    {
        .ClientId = "YOUR_CLIENT_ID",
        .LoginCallback = LocalUri,
        .LogoutCallback = LocalUri.CombineUrl("logout/")
    }
End Class
