' Edits a mail configuration and lets the user send a test before accepting. EstablecerViewModel
' binds the panel's model properties to the account. The verification command runs VerifyAccount,
' which takes one of two paths. With a host it tests the custom SMTP server built from the typed
' fields; without one it sends a test message to the from address through AmazonSimpleMailAction's
' default path. While a test runs, IsVerifyingAccount disables the command and the image and text
' show progress, then both are reset and the outcome is shown in a box.
Imports System.Net.Mail
Imports System.Windows
Imports System.Windows.Media
Imports ValmeZo
Imports DralaZa
Imports Crono.Sql
Imports DorsaVel.Controls
Imports DevExpress.Xpf.Ribbon

Namespace Paneles
Public Class PanelSmtpAccount
  Inherits PanelBase
  <ModelProperty> Property Host As String
  <ModelProperty> Property Port As Integer
  <ModelProperty> Property Username As String
  <ModelProperty> Property Password As String
  <ModelProperty> Property IsSsl As Boolean
  <ModelProperty> Property FromAddress As String
  <ModelProperty> Property DisplayName As String
  ''' <summary>
  ''' A custom server is in use exactly when Host has a value. Switching on fills a placeholder host
  ''' and, if no port is set, port 587. Switching off clears Host, so the other test path is taken.
  ''' </summary>
  Public Property UseCustomSmtpServer As Boolean
    Get
      Return Not Host.IsNullOrEmpty
    End Get
    Set (value As Boolean)
      If value Then
        Host = "smtp.example.com"
        If Port = 0 Then Port = 587
      Else
        Host = Nothing
      End If
    End Set
  End Property

  Public Property VerificationImage As ImageSource = Recursos.BitmapImage("/Resources/img/32x32/server_from_client.png")
  Public Property VerificationText As String = ValmeZo.Language.Literals.TestEmail
  Public Property IsVerifyingAccount As Boolean

  Private Sub New(account As MailConfiguration)
    MyBase.New(ValmeZo.Language.Literals.EmailConfiguration)
    InitializeComponent()

    Me.StartSize = New Size(MinWidth, MinHeight)
    Me.IsHeightSizable = False
    EstablecerViewModel(account, True)
  End Sub

  Public Property VerifyAccountCommand As Comando = New Comando(AddressOf VerifyAccount, AddressOf CanVerifyAccount)

  Private Function CanVerifyAccount As Boolean
    Return Not IsVerifyingAccount
  End Function

  Public Shared Function Show(account As MailConfiguration) As Boolean
    Return VentanaBase.MostrarVentana(New PanelSmtpAccount(account))
  End Function

  Public Async Sub VerifyAccount()
    IsVerifyingAccount = True
    VerificationImage = ImagenesAnimadas.LoadingAnimado
    VerificationText = ValmeZo.Language.Literals.TestingEmail

    Dim result As ExecutionResult = Nothing
    If UseCustomSmtpServer Then
      Dim configuration = New MailConfiguration With {.Host = Host, .Port = Port, .IsSsl = IsSsl, .Username = Username, .Password = Password}
      Await ViewModelClon.RunTask(Sub() result = configuration.TestSmtpAccount())
    ElseIf FromAddress.IsNullOrEmpty Then
      result = New ExecutionResult(ValmeZo.Language.Literals.TheEmailMustBeSpecified, ExecutionResultType.Error)
    Else
      Dim message = New MailMessage With {
        .Subject = "Test email",
        .Body = "Test email body"
      }
      Await ViewModelClon.RunTask(
      Sub()
        Try
          ' Adding the address inside the Try lets a malformed address end up as an error result
          ' instead of escaping the task.
          message.To.Add(FromAddress)
          Dim action = New AmazonSimpleMailAction With {
            .Message = message
          }
          message.From = AmazonSimpleMailAction.DefaultFromAddress(FromAddress, DisplayName)
          action.ExecuteDefault
          ' Single holds because exactly one recipient was added above.
          result = New ExecutionResult(String.Format(ValmeZo.Language.Literals.EmailSentToParameter, message.To.Single.Address), ExecutionResultType.Correct)
        Catch ex As Exception
          result = New ExecutionResult(ex.RelevantException.Message, ExecutionResultType.Error)
          ex.ExcepcionSilenciosa
        End Try
      End Sub)
    End If
    If result.ResultType = ExecutionResultType.Correct Then
      VerificationImage = Recursos.BitmapImage("/Resources/img/32x32/server_from_client.png")
    Else
      VerificationImage = Recursos.BitmapImage("/Resources/img/32x32/server_error.png")
    End If
    VerificationText = ValmeZo.Language.Literals.TestEmail
    IsVerifyingAccount = False
    ' The panel's own properties were changed directly, so the bound view model is asked to
    ' re-read them before the result box appears.
    ViewModelClon.NotifySomePropertiesMightHaveChanged()
    Box(result)
  End Sub
End Class
End Namespace
