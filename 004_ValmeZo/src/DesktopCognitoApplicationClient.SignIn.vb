Imports System.Net
Imports System.Threading
Imports ValmeZo.Language

Partial Public Class DesktopCognitoApplicationClient

    ''' <summary>
    ''' Signs in through the hosted sign-in page: listens on LoginCallback, opens LoginUri in the
    ''' browser and waits for its redirect with the authorization code (until cancellation), answers
    ''' the browser with the result page, exchanges the code for the tokens and keeps the refresh
    ''' token for the next start.
    ''' </summary>
    Private Overloads Async Function Authenticate(cancellation As CancellationToken) As Task(Of WebToken)
        Dim listener As HttpListener = Nothing
        Try
            listener = StartListener(LoginCallback)
            Try
                Start(LoginUri)
            Catch ex As Exception
                Throw New SydadexException(Literals.FailedToOpenSignInPage, ex, False)
            End Try

            ' Cancelling stops the listener, which ends the wait below.
            Dim context As HttpListenerContext
            Dim registration = cancellation.Register(AddressOf listener.Stop)
            Try
                context = Await listener.GetContextAsync.ConfigureAwait(False)
            Catch ex As Exception
                If cancellation.IsCancellationRequested Then Throw New OperationCanceledException(cancellation)
                Throw New SydadexException(Literals.FailedToGetSignInResponse, ex, False)
            Finally
                registration.Dispose()
            End Try

            Dim code = context.Request.QueryString("code")
            Dim token As WebToken = Nothing
            If code IsNot Nothing Then token = Await GetTokenFromCodeAsync(code).ConfigureAwait(False)
            If token Is Nothing Then
                Await WriteResponse(context.Response, Literals.SignIn, Literals.ThereWasAnErrorGettingTheLoginToken)
                Throw New SydadexException(Literals.ThereWasAnErrorGettingTheLoginToken)
            End If
            Await WriteResponse(context.Response, Literals.SignIn, Literals.ExclamationWelcome)
            SaveToken(token)
            Return token
        Finally
            ' The listener is still Nothing when StartListener threw.
            DirectCast(listener, IDisposable)?.Dispose()
        End Try
    End Function

End Class
