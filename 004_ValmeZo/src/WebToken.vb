' Wraps the access, ID and refresh token strings of a session and reads times and identity from
' their JWT claims. It saves the refresh token encrypted. The shared ReadToken and Authenticate
' helpers publish the result as the process-wide Current. Building a token from a JSON response
' starts a background load of Calendas home data, which is kept in memory and also written to the
' desktop client's cache file.
Imports Sydadex.API.Calendas
Imports Sydadex.Cloud.Resources
Imports Sydadex.Sql
Imports Amazon.Extensions.CognitoAuthentication
Imports System.Text.Json
Imports System.IO
Imports Sydadex.Cloud.Resources.SydadexAuth
Imports System.Security.Claims

Public Class WebToken
    Private Shared _Current As WebToken
    Public Shared Property Current As WebToken
        Get
            Return _Current
        End Get
        Set(value As WebToken)
            _Current = value
        End Set
    End Property
    Public Property AccessToken As String
    Public Property IdToken As String
    Public Property RefreshToken As String
    Public ReadOnly Property AuthenticationTime As Date?
        Get
            Return GetDate("auth_time")
        End Get
    End Property
    Public ReadOnly Property IssuetAt As Date?
        Get
            Return GetDate("iat")
        End Get
    End Property
    Public ReadOnly Property ExpirationTime As Date?
        Get
            Return GetDate("exp")
        End Get
    End Property
    ''' <summary>
    ''' Reads the claim from the access-token payload. A missing payload or claim gives Nothing.
    ''' Otherwise the text is parsed as a Long epoch value and converted to local time.
    ''' </summary>
    Private Function GetDate(propName As String) As Date?
        Dim value = JsonWebTokens.GetPayload(AccessToken)?.GetIfExists(propName)
        Dim text As String = CStr(value)
        If text Is Nothing Then Return Nothing
        ' Long.Parse throws when the claim is not an integer string.
        Return Long.Parse(text).UnixEpochToDateTime.ToLocalTime
    End Function

    ''' <summary>
    ''' A missing JSON property leaves its token Nothing. Task.Run is not awaited, so the
    ''' constructor returns before the home data loads, and load errors are silenced by
    ''' TryReadCalendasData.
    ''' </summary>
    Public Sub New(jsonToken As JsonElement)
        AccessToken = jsonToken.GetPropertyIfExists(Of String)("access_token")
        IdToken = jsonToken.GetPropertyIfExists(Of String)("id_token")
        RefreshToken = jsonToken.GetPropertyIfExists(Of String)("refresh_token")

        Task.Run(Sub() TryReadCalendasData)

    End Sub

    ''' <summary>
    ''' Tokens built here have no refresh token and start no data load, so Save throws for them.
    ''' </summary>
    Public Sub New(accessToken As String, idToken As String)
        Me.AccessToken = accessToken
        Me.IdToken = idToken
    End Sub
    Public ReadOnly Property DisplayName As String
        Get
            Return SydadexUserName
        End Get
    End Property
    Public ReadOnly Property Username As String
        Get
            Return AccessToken?.JwtWebTokenUserName
        End Get
    End Property
    Public ReadOnly Property SydadexUserName As String
        Get
            Return Mail
        End Get
    End Property
    Public ReadOnly Property Mail As String
        Get
            Return IdToken?.JwtWebTokenEmail
        End Get
    End Property
    ''' <summary>
    ''' Example: with access "a" and ID "i" the header is "a|i". With no ID token it is "a". With no
    ''' access token it is Nothing.
    ''' </summary>
    Public ReadOnly Property AuthorizationHeader As String
        Get
            If AccessToken Is Nothing Then Return Nothing
            If IdToken Is Nothing Then Return AccessToken

            Return $"{AccessToken}|{IdToken}"
        End Get
    End Property

    ''' <summary>
    ''' Requires a refresh token. The old file is deleted and the folder created before the
    ''' encrypted text is written.
    ''' </summary>
    Public Sub Save(file As FileInfo)
        If RefreshToken Is Nothing Then Throw New NotExpectedException

        file.DeleteIfExists()
        file.Directory.CreateIfNotExists

        file.WriteText(RefreshToken.Encrypt)
    End Sub
    Private UpdatedCalendasData, NotUpdatedCalendasData As HomeData
    Public Sub TryReadCalendasData()
        Try
            ReadCalendasData()
        Catch ex As Exception
            ex.ExcepcionSilenciosa
        End Try
    End Sub
    ''' <summary>
    ''' The Finally block stores the result even on failure. If GetPageHome throws, data stays
    ''' Nothing and both fields are cleared. If only the import throws, the data is still kept and
    ''' cached before the exception propagates.
    ''' </summary>
    Public Sub ReadCalendasData()
        Dim data As HomeData = Nothing
        Try
            Dim client As New CalendasClient(Me)
            data = client.GetPageHome
            Config.Common.ImportRegisteredServersFromCalendas(data)
        Catch ex As Exception
            Throw
        Finally
            UpdatedCalendasData = data
            NotUpdatedCalendasData = data
            ' Writes to the shared desktop client's cache file, which lives in the per-user token
            ' folder and is removed by DeleteSavedToken.
            If data IsNot Nothing Then CalendasUserPool.DesktopApplicationClient.CalendasHomeFile.WriteText(data.JsonSerialize)
        End Try
    End Sub
    Public ReadOnly Property IsCalendasDataUpdated As Boolean
        Get
            Return UpdatedCalendasData IsNot Nothing
        End Get
    End Property
    Public ReadOnly Property CalendasHomeData As HomeData
        Get
            If UpdatedCalendasData IsNot Nothing Then Return UpdatedCalendasData

            ' Both fields are always set together, so when UpdatedCalendasData is Nothing this
            ' falls back to deserializing the cache file.
            Return NotUpdatedCalendasData.IfIsNull(Function() CalendasUserPool.DesktopApplicationClient.CalendasHomeFile.TryJsonDeserialize(Of HomeData))
        End Get
    End Property
    Public ReadOnly Property User As AuthenticatedUser
        Get
            Return New AuthenticatedUser With {.Username = SydadexUserName, .Mode = SydadexAuthenticationMode.Sydadex}
        End Get
    End Property
    ''' <summary>
    ''' Both shared helpers overwrite Current, even when the result is Nothing.
    ''' </summary>
    Public Shared Function ReadToken(client As CognitoApplicationClient) As WebToken
        Current = client.ReadToken

        Return Current
    End Function

    Public Shared Async Function Authenticate(client As CognitoApplicationClient) As Task(Of WebToken)
        Current = Await client.Authenticate()

        Return Current
    End Function
End Class
