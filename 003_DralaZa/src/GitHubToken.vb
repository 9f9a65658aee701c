' Holds a GitHub personal access token and checks it by asking GitHub for the user the token
' belongs to.
Imports ValmeZo
Imports Sydadex.Sql

Public Class GitHubToken
    Implements IGitHubToken

    Public Sub New()

    End Sub

    Public Sub New(token As String)
        Me.Token = token
    End Sub

    Public Property Token As String Implements IGitHubDriveCredentials.Token

    Public Property Name As String Implements IDriveCredentials.Name, IGitHubToken.Name

    Function Verify() As ExecutionResult Implements IDriveCredentials.Verify
        Dim resultado As ExecutionResult
        If Token.IsNullOrEmpty Then
            resultado = New ExecutionResult(Language.Literals.TheGitHubTokenMustBeSpecified, ExecutionResultType.Error)
        Else
            Try
                ' Blocks on the current-user request; a success reports that user's login in the
                ' result message.
                Dim user = GitHubDrive.ProductHeader.CreateNewClient(Me).User.Current().Result
                resultado = New ExecutionResult(Language.Literals.TheCredentialsAreCorrectTheUserAssociatedToThisAccountIsColonParameter.Formato(user.Login), ExecutionResultType.Correct)
            Catch ex As AggregateException
                ' Failed requests arrive wrapped in AggregateException, so the inner exception's
                ' message is the one reported.
                resultado = New ExecutionResult(Language.Literals.TheCredentialsAreNotCorrectColonParameter.Formato(ex.InnerException.EfectiveMessage()), ExecutionResultType.Error)
            Catch ex As Exception
                resultado = New ExecutionResult(ex.EfectiveMessage(), ExecutionResultType.Error)
            End Try
        End If
        Return resultado
    End Function
End Class
