' A WPF panel asks for a product key, checks it with a licence server and shows the outcome. After
' construction, every change to the key box runs ValidarClave. A well-formed key is sent to the
' server; a returned licence is saved and shown, and anything else sets a not-validated or unknown
' state. The EstadoValidacion setter is the one place that turns that state into message, colour
' and licence fields. Abrir shows the panel and then returns whatever licence the configuration
' holds.
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports ValmeZo
Imports ValmeZo.ExtensionesDeFileInfo
Imports DralaZa

Namespace Paneles

    Partial Public Class PanelLicencia
        Inherits PanelBase

        ''' <summary>
        ''' Each state maps to one message and colour in the EstadoValidacion setter: green, red or
        ''' orange.
        ''' </summary>
        Private Enum TipoEstadoValidacion
            Validado
            NoValidado
            Desconocido
        End Enum

        Private _EstadoValidacion As TipoEstadoValidacion
        ''' <summary>
        ''' Gates TextChanged until construction has set the first state. It becomes True before the
        ''' saved key is copied in, so that copy does trigger a validation.
        ''' </summary>
        Private Creado As Boolean = False
        Private Property EstadoValidacion As TipoEstadoValidacion
            Get
                Return _EstadoValidacion
            End Get
            Set(ByVal value As TipoEstadoValidacion)
                ' The three fields are cleared first, so only the Validado branch refills them.
                ' That branch reads Licencia, so Licencia must be assigned before the state is set
                ' to Validado.
                _EstadoValidacion = value
                txtOrganizacion.Text = String.Empty
                txtContacto.Text = String.Empty
                txtEmail.Text = String.Empty

                labelInfo.Content = String.Empty
                If value = TipoEstadoValidacion.Validado Then
                    labelInfo.Content = ValmeZo.Language.Literals.ValidProductKey
                    labelInfo.Foreground = System.Windows.Media.Brushes.Green
                    txtOrganizacion.Text = Licencia.Company
                    txtContacto.Text = Licencia.Name
                    txtEmail.Text = Licencia.Mail
                    labelInfo.IsEnabled = True
                ElseIf value = TipoEstadoValidacion.NoValidado Then
                    labelInfo.Content = ValmeZo.Language.Literals.EnterTheLicenseNumber
                    labelInfo.Foreground = System.Windows.Media.Brushes.Red
                ElseIf value = TipoEstadoValidacion.Desconocido Then
                    labelInfo.Content = ValmeZo.Language.Literals.ItWasNotPossibleToValidateProductKey
                    labelInfo.Foreground = System.Windows.Media.Brushes.Orange
                End If
            End Set
        End Property

        Private Licencia As Licence

        Private Sub New()
            MyBase.New(ValmeZo.Language.Literals.ProductKey)
            InitializeComponent()
            EstadoValidacion = TipoEstadoValidacion.NoValidado
            Creado = True

            ' Assigning the saved key raises TextChanged with Creado already True, so a stored key
            ' is checked against the server as soon as the panel opens.
            If LicenceConfiguration.Licence IsNot Nothing Then
                txtLicencia.Text = LicenceConfiguration.Licence.LicenceKey
            End If
            txtLicencia.Focus()
            ActualizarInfoProxy()
            Me.StartSize = New Size(600, 550)
            IsHeightSizable = False
            IsWidthSizable = False
            AcceptIconVisible = False
            MostrarBtnCancelar = False
        End Sub

        Public Shared Function Create() As PanelLicencia
            Return New PanelLicencia()
        End Function

        ''' <summary>
        ''' The result can be Nothing when no licence has been configured by the time MostrarVentana
        ''' returns.
        ''' </summary>
        Friend Shared Function Abrir() As Licence
            VentanaBase.MostrarVentana(PanelLicencia.Create())
            Return LicenceConfiguration.Licence
        End Function

        Private Sub ValidarClave()
            ' A badly formed key never reaches the server and goes straight to NoValidado. While
            ' typing, only texts that pass the format check cause a network call.
            If Licence.IsValidKeyFormat(txtLicencia.Text) Then
                txtOrganizacion.Text = String.Empty
                txtContacto.Text = String.Empty
                txtEmail.Text = String.Empty

                labelInfo.Content = ValmeZo.Language.Literals.ValidatingProductKeyElipsis
                labelInfo.Foreground = System.Windows.Media.Brushes.Green
                Me.InvalidateVisual()
                Cursor = Cursors.Wait
                Try
                    Dim LicenciaTmp As ILicenceInformation = LicenceServer.GetLicenceInformation(txtLicencia.Text)
                    If LicenciaTmp IsNot Nothing Then
                        ' If the returned object is not a Licence, DirectCast throws
                        ' InvalidCastException. The catch below handles it and the state becomes
                        ' Desconocido.
                        Licencia = DirectCast(LicenciaTmp, Licence)
                        Licencia.SaveLicence()
                        EstadoValidacion = TipoEstadoValidacion.Validado
                    Else
                        EstadoValidacion = TipoEstadoValidacion.NoValidado
                    End If
                Catch ex As Exception
                    EstadoValidacion = TipoEstadoValidacion.Desconocido
                    MsgBox(ValmeZo.Language.Literals.CouldNotValidateLicenseNumberMayBeProblemsWithInternetConnectionOrServerMeyNotBeOperationalAtThisTimeTryItAgainLater, MsgBoxStyle.Critical, ValmeZo.Language.Literals.ValidateLicenseNumber)
                    ' Holding Control while the failure is reported also shows the exception
                    ' message and stack trace.
                    If Device.IsControlKeyDown Then
                        Dim msg As New StringBuilder
                        msg.AppendLine(ex.Message)
                        msg.AppendLine()
                        msg.AppendLine(ex.StackTrace)
                        MsgBox(msg.ToString, MsgBoxStyle.Critical, ValmeZo.Language.Literals.ErrorMessage)
                    End If
                End Try
                ' The catch does not rethrow, so the normal cursor comes back on success,
                ' rejection and failure alike.
                Cursor = Cursors.Arrow
            Else
                EstadoValidacion = TipoEstadoValidacion.NoValidado
            End If
        End Sub

        Private Sub txtLicencia_TextChanged_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles txtLicencia.KeyDown
            ' Enter retries only after a failed server call. Valid and rejected outcomes are
            ' already recomputed on every text change.
            If e.Key = Key.Enter And EstadoValidacion = TipoEstadoValidacion.Desconocido Then
                ValidarClave()
            End If
        End Sub

        Private Sub txtLicencia_TextChanged(sender As Object, e As System.EventArgs) Handles txtLicencia.TextChanged
            If Creado Then
                ValidarClave()
            End If
        End Sub

        Private Sub ActualizarInfoProxy()
            ' The proxy description is shown in parentheses, for example "(description)".
            proxyState.Text = $"({NetworkProxy.CurrentProxyDescription()})"
        End Sub

        Private Sub AbrirPaginaDescarga(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
            ' The clicked TextBlock's own text is what gets opened, so that text must be the
            ' target to launch.
            ProcessStart(CType(sender, TextBlock).Text)
        End Sub

        Private Sub AbrirProxy(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
            PanelProxy.Show()
            ' This runs after the proxy panel call, so the label shows any proxy change made
            ' there.
            ActualizarInfoProxy()
        End Sub

        Public Overrides Sub OnClose()
            ' This only warns; nothing here stops the panel from closing without a licence.
            If LicenceConfiguration.Licence Is Nothing Then
                UserInteraction.BoxWarning(ValmeZo.Language.Literals.YouNeedLinceseNumberToUseCronoSolutionCanGetOneFromDemoCrono)
            End If
        End Sub

    End Class

End Namespace
