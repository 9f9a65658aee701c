' A dialog for editing one host network credential: a host address, a username and a password. The
' fields are bound through the view model that the constructor sets from the given credentials.
' Host is exposed as a Uri but stored as the typed text in StringHost, so saving and verifying
' both first reject text that is not a well-formed absolute URI. VerifyAccount swaps the global
' Config.Common.Environment for one holding only the typed credentials and downloads from the host
' on a background task. It then shows the outcome and restores the previous environment in
' Finally.
Imports System.Windows
Imports System.Windows.Media
Imports Crono
Imports ValmeZo
Imports ValmeZo.Language
Imports Crono.Sql

Namespace Paneles

    Partial Public Class PanelNetworkCredential
        Inherits PanelBase

        ''' <summary>
        ''' Shared, so the bitmap is loaded once; it is the idle icon that each verification run
        ''' restores.
        ''' </summary>
        Private Shared ReadOnly CheckImage As ImageSource = Recursos.BitmapImage("/Resources/img/32x32/check.png")

        ''' <summary>
        ''' Raw text behind Host, kept so that input which is not a URI can still be held and quoted
        ''' in the format error.
        ''' </summary>
        Public Property StringHost As String

        <ModelProperty>
        Public Property Host As Uri
            Get
                ' An unset StringHost gives a Nothing Host.
                Return StringHost?.TryToUri()
            End Get
            Set(value As Uri)
                StringHost = value?.ToString
            End Set
        End Property
        <ModelProperty>
        Public Property Username As String
        <ModelProperty>
        Public Property Password As String

        ''' <summary>
        ''' Private, so instances are only built through Show.
        ''' </summary>
        Private Sub New(credentials As HostNetworkCredentials)
            MyBase.New(ValmeZo.Language.Literals.NetworkCredential)
            InitializeComponent()
            StartSize = New Size(MinWidth, MinHeight)
            IsHeightSizable = False
            AcceptIconVisible = False
            Me.EstablecerViewModel(credentials, False)
        End Sub

        Public Property VerificationImage As ImageSource = CheckImage
        Public Property VerificationText As String = Literals.Verify
        Public Property IsVerifyingAccount As Boolean
        ''' <summary>
        ''' Can-execute is false while a check is running, so a second check cannot start on top of
        ''' the first.
        ''' </summary>
        Public Property CheckCredentialCommand As Comando = New Comando(Sub() VerifyAccount(), Function() Not IsVerifyingAccount)

        Public Overrides Function GuardarCambios() As Boolean
            If Not Me.Host.IsWellFormedAbsoluteUri Then
                UserInteraction.Box(String.Format(ValmeZo.Language.Literals.UrlIncorrectFormatParameterBetweenQuotes, Me.StringHost))
                Return False
            Else
                Return MyBase.GuardarCambios()
            End If
        End Function

        Public Shared Function Show(credentials As HostNetworkCredentials) As Boolean
            Return VentanaBase.MostrarVentana(New PanelNetworkCredential(credentials))
        End Function

        Public Async Sub VerifyAccount()
            If Not Me.Host.IsWellFormedAbsoluteUri Then
                UserInteraction.Box(String.Format(ValmeZo.Language.Literals.UrlIncorrectFormatParameterBetweenQuotes, Me.StringHost))
                Return
            End If

            ' Captured before the Try so that Finally restores it whether verification succeeds,
            ' reports an error or throws.
            Dim initialEnviroment = Config.Common.Environment

            Try
                Me.IsVerifyingAccount = True
                Me.VerificationImage = Controls.ImagenesAnimadas.LoadingAnimado
                Me.VerificationText = ValmeZo.Language.Literals.Verifying
                ' The download below runs while the global environment carries only the
                ' credentials typed in this panel.
                Config.Common.Environment = New EngineContext With {
                    .NetworkCredentials = {
                        New HostNetworkCredentials With {
                            .Host = Me.Host,
                            .Username = Me.Username,
                            .Password = Me.Password
                        }
                    }
                }

                Dim testHost = Me.Host
                Dim box As ExecutionResult = Nothing

                Await Me.ViewModelClon.RunTask(
                    Sub()
                        ' Download failures become an Error result here, so a bad host or login is
                        ' shown as a message instead of reaching the outer Catch.
                        Try
                            testHost.DownloadString(0)
                            box = New ExecutionResult(String.Format(Literals.ParameterHasBeenAccessedSuccessfully, testHost.ToString), ExecutionResultType.Correct)
                        Catch ex As Exception
                            box = New ExecutionResult(ex.Message, ExecutionResultType.Error)
                        End Try
                    End Sub
                )
                Me.VerificationImage = CheckImage
                Me.VerificationText = Literals.Verify
                Me.IsVerifyingAccount = False
                ' The reset properties are plain auto-properties that raise no notification, so
                ' the bound view model is told to refresh.
                Me.ViewModelClon.NotifySomePropertiesMightHaveChanged()

                UserInteraction.Box(box)

            Catch ex As Exception
                ' Repeats the reset so the panel never stays stuck in the verifying state after an
                ' unexpected exception.
                Me.VerificationImage = CheckImage
                Me.VerificationText = Literals.Verify
                Me.IsVerifyingAccount = False
                Me.ViewModelClon.NotifySomePropertiesMightHaveChanged()
                UserInteraction.Box(ex)
            Finally
                Config.Common.Environment = initialEnviroment
            End Try

        End Sub

    End Class
End Namespace
