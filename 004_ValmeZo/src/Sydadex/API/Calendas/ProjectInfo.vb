' Carries a smaller project record: identity, description, time zone, privacy, ownership,
' repository and follow flag, plus a follower list, but no event, tally or issue collections.
Imports ValmeZo
Imports Sydadex.API.Users
Imports Sydadex.API.Issues

Namespace Global.Sydadex.API.Calendas
Public Class ProjectInfo
    Public Property Id As String
    Public Property Code As String
    Public Property Name As String
    Public Property Description As String
    Public Property TimeZone As String
    Public Property IsPrivate As Boolean
    Public Property Owner As String
    Public Property OwnerId As String
    Public Property IsOwned As Boolean
    Public Property GithubOwner As String
    Public Property RepositoryName As String
    Public Property IsFollowed As Boolean
    ''' <summary>
    ''' Stays Nothing unless set, and each item holds the same Follower and Name pair as the other
    ''' follower classes.
    ''' </summary>
    Public Property Followers As IEnumerable(Of ProjectInfo_Followers)
End Class
Public Class ProjectInfo_Followers
    Public Property Follower As String
    Public Property Name As String
End Class
End Namespace
