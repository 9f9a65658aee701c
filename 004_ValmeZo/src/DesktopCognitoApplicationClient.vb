' Keeps a desktop user signed in to a Cognito user pool by storing the refresh token encrypted in
' a per-client, per-Windows-user folder and restoring the session by refreshing that token.
' Authenticate lets only the most recent concurrent call finish, and cancels any earlier one.
' Logout deletes the stored files and then calls Start with the logout address. It then waits up
' to three seconds on a local HttpListener for the sign-out callback and answers it with a
' filled-in HTML template.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports Sydadex.Cloud.Resources
Imports Sydadex.Cloud.Resources.SydadexAuth.Model
Imports ValmeZo.Language
Imports Sydadex.Sql
Imports Amazon.CognitoIdentityProvider
Imports Amazon.Extensions.CognitoAuthentication

Partial Public Class DesktopCognitoApplicationClient
    Inherits CognitoApplicationClient


    Public Sub New(userPool As CognitoUserPool)
        MyBase.New(userPool)
    End Sub

    ''' <summary>
    ''' The URI string becomes the listener prefix as is. HttpListener prefixes must end with a
    ''' slash. Any failure to add the prefix or start the listener is rethrown as a
    ''' SydadexException.
    ''' </summary>
    Private Function StartListener(uri As Uri) As HttpListener

        Try
            Dim listener As New HttpListener
            listener.Prefixes.Add(uri.ToString)
            listener.Start()

            Return listener
        Catch ex As Exception
            Throw New SydadexException(Literals.AnErrorOccurredWhileTryingToCreateTheLoginListener, ex, False)
        End Try
    End Function

    Public Sub SaveToken(token As WebToken)
        token.Save(DefaultRefreshTokenFile)
    End Sub

    ''' <summary>
    ''' Removes both the refresh token and the cached home data, so a later ReadToken returns
    ''' Nothing.
    ''' </summary>
    Public Sub DeleteSavedToken()
        DefaultRefreshTokenFile.DeleteIfExists
        CalendasHomeFile.DeleteIfExists
    End Sub

    ''' <summary>
    ''' Returns Nothing only when no token file exists. Otherwise the result comes from the read,
    ''' decrypt and refresh chain.
    ''' </summary>
    Public Overrides Function ReadToken() As WebToken
        Return If(DefaultRefreshTokenFile.Exists, ReadToken(DefaultRefreshTokenFile), Nothing)
    End Function

    Public Overloads Function ReadToken(file As FileInfo) As WebToken
        Dim refreshToken As String = file.TryReadAllText.TryDecrypt

        ' If reading or decrypting yields Nothing, no refresh is attempted and Nothing is
        ' returned.
        Return If(refreshToken Is Nothing, Nothing, Refresh(refreshToken))
    End Function

    Public ReadOnly Property DefaultTokenDirectory As DirectoryInfo
        Get
            ' Builds the path temp/tokens/ClientId/"user " plus the filename-safe Windows user
            ' name, so each client and each Windows user get separate files.
            Return SydadexDirectories.TempDirectory.CombineDirectory("tokens").CombineDirectory(ClientId).CombineDirectory($"user {CurrentDomain.WindowsUserName.ToValidFilename}".NoTranslate)
        End Get
    End Property

    Public ReadOnly Property DefaultRefreshTokenFile As FileInfo
        Get
            Return DefaultTokenDirectory.Combine("refreshToken.txt")
        End Get
    End Property

    Public ReadOnly Property CalendasHomeFile As FileInfo
        Get
            Return DefaultTokenDirectory.Combine("calendasHome.json")
        End Get
    End Property

    ''' <summary>
    ''' Holds the cancellation source of the authentication in progress. Read and written only under
    ''' Locker.
    ''' </summary>
    Private CurrentAuthCancellationTokenSource As CancellationTokenSource
    Private ReadOnly Locker As New Object
    ''' <summary>
    ''' Example: call A starts, then call B starts. B cancels A's source and takes the field. When
    ''' A's inner call returns, the field no longer holds A's source, so A throws
    ''' OperationCanceledException. B clears the field and returns its result.
    ''' </summary>
    Public Overrides Async Function Authenticate() As Task(Of WebToken)
        Dim cts As New CancellationTokenSource
        SyncLock Locker
            If CurrentAuthCancellationTokenSource IsNot Nothing AndAlso Not CurrentAuthCancellationTokenSource.IsCancellationRequested Then
                CurrentAuthCancellationTokenSource.Cancel()
            End If
            CurrentAuthCancellationTokenSource = cts
        End SyncLock

        ' The await happens between the two locks because Visual Basic does not allow Await inside
        ' SyncLock.
        Dim result = Await Authenticate(cts.Token)

        SyncLock Locker
            If CurrentAuthCancellationTokenSource Is cts Then
                CurrentAuthCancellationTokenSource = Nothing

                Return result
            Else
                Throw New OperationCanceledException
            End If
        End SyncLock
    End Function

    Public Async Function Logout() As Task
        ' The local token is gone even if the sign-out steps below throw.
        DeleteSavedToken
        Dim context As HttpListenerContext
        Dim listener As HttpListener = Nothing
        Try
            ' The listener is started before Start, so a callback that arrives quickly still finds
            ' someone listening.
            listener = StartListener(LogoutCallback)
            Try
                Start(LogoutUri)
            Catch ex As Exception
                Throw New SydadexException(Literals.FailedToOpenSignOutPage, ex, False)
            End Try
            ' After 3000 ms the registration stops the listener. This makes the pending
            ' GetContextAsync fail, and that failure surfaces as the sign-out response exception.
            Dim cts As New CancellationTokenSource(3000)
            Dim registration = cts.Token.Register(AddressOf listener.Stop)
            Try
                context = Await listener.GetContextAsync.ConfigureAwait(False)
            Catch ex As Exception
                Throw New SydadexException(Literals.FailedToGetSignOutResponse)
            Finally
                registration.Dispose()
            End Try
            Await WriteResponse(context.Response, Literals.SessionClosed, Literals.ExclamationSeeYou)
        Finally
            ' listener is still Nothing if StartListener threw, and the null-conditional skips
            ' disposal in that case.
            DirectCast(listener, IDisposable)?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Replaces the {Title}, {Message} and {EndMessage} placeholders in the shared template.
    ''' Chunking and keep-alive are turned off, so the browser gets one complete response and the
    ''' connection closes.
    ''' </summary>
    Private Shared Async Function WriteResponse(response As HttpListenerResponse, title As String, message As String) As Task
        Dim output As Stream
        Dim responseString = CommonResources.AuthRedirectPage.ToString
        responseString = responseString.Replace("{Title}".NoTranslate, title)
        responseString = responseString.Replace("{Message}".NoTranslate, message)
        responseString = responseString.Replace("{EndMessage}".NoTranslate, Literals.YouMayNowCloseThisWindow)
        output = response.OutputStream
        ' ContentLength64 is the UTF-8 byte count, not the character count, so it stays correct
        ' for non-ASCII localized text.
        Dim buffer As Byte() = Encoding.UTF8.GetBytes(responseString)
        response.ContentType = MimeType.html.DescriptionAttribute
        response.ContentLength64 = buffer.Length
        response.SendChunked = False
        response.KeepAlive = False
        Await output.WriteAsync(buffer, 0, buffer.Length).ConfigureAwait(False)

        Await output.FlushAsync.ConfigureAwait(False)
        output.Close()
        response.Close()
    End Function
End Class
