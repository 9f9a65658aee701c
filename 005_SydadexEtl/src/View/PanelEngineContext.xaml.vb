' Edits an EngineContext stored in a file through a panel window. Mostrar deserializes the file,
' passes the context to the private constructor, and writes it back to the same file when the
' window reports acceptance. The SMTP settings are kept as seven flat properties, which
' MailAccount packs into a MailConfiguration or fills from one. ProbarServidor tests that
' configuration on a background task, and disables the test command while the test runs.
Imports System.IO
Imports System.Windows
Imports System.Windows.Media
Imports ValmeZo
Imports sydadex.Sql
Imports DorsaVel
Imports DorsaVel.Controls
Imports DorsaVel.Paneles

Namespace View
Public Class PanelEngineContext
    Inherits PanelBase

    Public Property VistaSeleccionada As VistasPanelEngineContext = VistasPanelEngineContext.Connection

    <ModelProperty>
    Public Property Connection As IDataSource
    <PanelBase.EvitarModificado>
    <ModelProperty>
    Public Property MailAccount As MailConfiguration
        Get
            ' Returns Nothing only when host, username and from-address are all null or empty. A
            ' port or password on its own still yields Nothing, so ProbarServidor rejects it.
            If SmtpAccountHost.IsNullOrEmpty AndAlso
               SmtpAccountUsername.IsNullOrEmpty AndAlso
               SmtpAccountFromAddress.IsNullOrEmpty Then
                Return Nothing
            Else
                ' A new MailConfiguration is built on every read, so changes made to the returned
                ' object are not stored back in the Smtp properties.
                Return New MailConfiguration With {
                    .Host = SmtpAccountHost,
                    .Port = SmtpAccountPort,
                    .Username = SmtpAccountUsername,
                    .Password = SmtpAccountPassword,
                    .IsSsl = SmtpAccountIsSsl,
                    .FromAddress = SmtpAccountFromAddress,
                    .DisplayName = SmtpAccountDisplayName
                }
            End If
        End Get
        Set(value As MailConfiguration)
            ' Assigning Nothing leaves the current Smtp values as they are rather than clearing
            ' them.
            If value IsNot Nothing Then
                SmtpAccountHost = value.Host
                SmtpAccountPort = value.Port
                SmtpAccountUsername = value.Username
                SmtpAccountPassword = value.Password
                SmtpAccountIsSsl = value.IsSsl
                SmtpAccountFromAddress = value.FromAddress
                SmtpAccountDisplayName = value.DisplayName
            End If
        End Set
    End Property
    Public Property SmtpAccountHost As String
    Public Property SmtpAccountPort As Integer
    Public Property SmtpAccountUsername As String
    Public Property SmtpAccountPassword As String
    Public Property SmtpAccountIsSsl As Boolean
    Public Property SmtpAccountFromAddress As String
    Public Property SmtpAccountDisplayName As String

    Private Sub New(ec As EngineContext)
        MyBase.New("Engine config")
        ' The command can run only when no test is in progress, because ProbarServidor sets
        ' ProbandoServidor for the whole test.
        ProbarServidorCommand = New Comando(AddressOf ProbarServidor, Function() Not ProbandoServidor)
        ImagenSmtp = ImagenesEtl.IcoServerFromClient
        TextoSmtp = Common.Language.Literals.TestServer
        InitializeComponent()
        StartSize = New Size(MinWidth, MinHeight)
        Modificado = False
        EstablecerViewModel(ec, False)
    End Sub

    <PanelBase.EvitarModificado>
    Public Property ProbandoServidor As Boolean
    Public Property ProbarServidorCommand As Comando
    <PanelBase.EvitarModificado>
    Public Property ImagenSmtp As ImageSource
    <PanelBase.EvitarModificado>
    Public Property TextoSmtp As String


    Public Shared Sub Mostrar(file As FileInfo)
        Dim process As EngineContext
        'de aqui procesamos el contenido del fichero de contexto
        Try
            ' Any failure, such as an unreadable or malformed file, falls back to an empty
            ' EngineContext. That empty context overwrites the file if the user accepts.
            process = file.SydadexDeserialize(Of EngineContext)
        Catch ex As Exception
            process = New EngineContext
        End Try
        ' The file is written only when MostrarVentana returns True.
        If VentanaBase.MostrarVentana(New PanelEngineContext(process)) Then
            'guardamos el fichero en disco
            file.WriteText(process.SydadexSerialize)
        End If
    End Sub

    Public Overrides Function GuardarCambios() As Boolean
        Return MyBase.GuardarCambios()
    End Function

    Public Async Sub ProbarServidor()
        If MailAccount Is Nothing Then
            UserInteraction.BoxError(ValmeZo.Language.Literals.CouldNotConnectMailServerCheckFieldAndRetry)
            Return
        End If
        ' The busy flag, animated image and text are set before the await, so the panel shows that
        ' the test is running.
        ProbandoServidor = True
        ImagenSmtp = ImagenesAnimadas.LoadingAnimado
        TextoSmtp = Common.Language.Literals.TestingSmtpServer
        Dim result As ExecutionResult = Nothing
        Integer.Parse(MailAccount.Port, Globalization.NumberStyles.AllowLeadingWhite Or Globalization.NumberStyles.AllowTrailingSign Or Globalization.NumberStyles.AllowParentheses)
        Await ViewModelClon.RunTask(Sub()
                                        result = MailAccount.TestSmtpAccount
                                    End Sub)
        ' Only a Correct result restores the normal server icon; every other result type shows the
        ' error icon.
        If result.ResultType = ExecutionResultType.Correct Then
            ImagenSmtp = ImagenesEtl.IcoServerFromClient
        Else
            ImagenSmtp = ImagenesEtl.IcoServerError
        End If
        TextoSmtp = Common.Language.Literals.TestServer
        ProbandoServidor = False
        ' Refreshes the view model clone after the state changes above, before the result box is
        ' shown.
        ViewModelClon.NotifySomePropertiesMightHaveChanged()
        UserInteraction.Box(result)
    End Sub

End Class

Public Enum VistasPanelEngineContext
    Connection
    SmtpAccount
End Enum
End Namespace
