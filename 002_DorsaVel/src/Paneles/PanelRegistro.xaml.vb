' Shows a registration form, generates a random key for a new licence and binds the licence as the
' view model. On save it checks the required fields, uploads the licence to the licence server and
' then stores it locally. The result depends on whether the stored licence now carries the
' generated key. The form also lets the user enter an existing licence or open the proxy settings.
Imports ValmeZo
Imports ValmeZo.Language
Imports System.Windows
Imports System.Windows.Input
Namespace Paneles
Public Class PanelRegistro : Inherits PanelBase

    <ModelProperty>
    Public Property Name As String

    <ModelProperty>
    Public Property Mail As String

    <ModelProperty>
    Public Property Company As String

    <ModelProperty>
    Public Property Country As String

    <ModelProperty>
    Public Property City As String

    Private ReadOnly Licence As Licence

    Public Sub New()
        MyBase.New(Literals.Registration)
        InitializeComponent()
        ActualizarInfoProxy()
        Licence = New Licence With {.LicenceKey = ValmeZo.Random.GenerateLicenceKey()}
        EstablecerViewModel(Licence, True)

        StartSize = New Size(MinWidth, MinHeight)
        IsHeightSizable = False
        IsWidthSizable = False
        AcceptIconVisible = False
        MostrarBtnCancelar = False
    End Sub

    ''' <summary>
    ''' Fields are checked in a fixed order: name, mail, country, city. Only the first missing one
    ''' is reported.
    ''' </summary>
    Public Overrides Function GuardarCambios() As Boolean
        If String.IsNullOrEmpty(Name) Then
            UserInteraction.Box(Literals.EnterYourName)
            Return False

        ElseIf String.IsNullOrEmpty(Mail) Then
            UserInteraction.Box(Literals.EnterAContactEmail)
            Return False

        ElseIf cboPais.SelectedIndex = 0 Then
            UserInteraction.Box(Literals.SelectYourCountry)
            Return False

        ElseIf String.IsNullOrEmpty(City) Then
            UserInteraction.Box(Literals.EnterYourCity)
            Return False

        Else
            Try
                DralaZa.LicenceServer.Upload(Licence)
                Licence.SaveLicence()
                UserInteraction.Box(Literals.RegistrationCompletedSuccessfully)
            Catch ex As Exception
                UserInteraction.Box(Literals.ThereWasAProblemWhileRegisteringCheckInternetOrContactSydadex, ex)
            End Try
            ' Returns True only when the stored licence has the key generated in the constructor.
            ' A failed upload or save, already reported to the user, gives False.
            Return (LicenceConfiguration.Licence?.LicenceKey = Licence.LicenceKey)
        End If
    End Function


    Public Shared Function Abrir() As Boolean
        VentanaBase.MostrarVentana(New PanelRegistro)
        ' Reports whether any licence exists after the window closes. A licence entered through
        ' IntroducirLicencia also counts.
        Return LicenceConfiguration.Licence IsNot Nothing
    End Function


    Public Property IntroducirLicenciaCommand As New Comando(AddressOf IntroducirLicencia)

    Private Sub IntroducirLicencia()
        ' Closes the registration form only when the licence panel returns a result.
        If PanelLicencia.Abrir IsNot Nothing Then Close()
    End Sub


    Private Sub ActualizarInfoProxy()
        proxyState.Text = $"({NetworkProxy.CurrentProxyDescription()})"
    End Sub

    Private Sub AbrirProxy(sender As Object, e As MouseButtonEventArgs)
        PanelProxy.Show
        ' Refreshes the proxy description after the proxy dialog closes, so the label shows any
        ' change made there.
        ActualizarInfoProxy()
    End Sub

End Class
End Namespace
