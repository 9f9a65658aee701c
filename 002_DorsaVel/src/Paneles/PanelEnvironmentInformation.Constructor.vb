Imports System.Globalization
Imports ValmeZo
Imports ValmeZo.Language

Namespace Paneles
Partial Public Class PanelEnvironmentInformation

    ''' <summary>The view shown (SelectedView).</summary>
    Private _SelectedView As PanelEnvironmentInformationViews

    ''' <summary>
    ''' Opens on <paramref name="view"/>. Each view's text is read the first time the view is shown; the
    ''' document and server views describe <paramref name="documentInfo"/> (the active document when the
    ''' panel opened, or Nothing).
    ''' </summary>
    Private Sub New(documentInfo As DocumentInfo, view As PanelEnvironmentInformationViews)
        MyBase.New(Literals.EnvironmentInformation)
        _DefaultView = view
        _RuntimeInfo = New InfoRetriever(AddressOf GetRunTimeInfo)
        _CurrentUserInfo = New InfoRetriever(
            Function() New With {
                .UserName = Environment.UserName,
                .UserDomainName = Environment.UserDomainName,
                .MachineName = Environment.MachineName,
                .Culture = CultureInfo.CurrentCulture.Name,
                .UICulture = CultureInfo.CurrentUICulture.Name}.JsonSerialize)
        _DocumentInfo = New InfoRetriever(Function() If(documentInfo Is Nothing, String.Empty, ExtensionesDeObject_Common.JsonSerialize(CObj(documentInfo))))
        _ServerInfo = New InfoRetriever(
            Function() If(documentInfo Is Nothing, String.Empty, New With {
                documentInfo.UsesServerEndPoints,
                documentInfo.ServerEndPoint,
                documentInfo.DataSourceType,
                documentInfo.DatabaseName}.JsonSerialize))
        _InstallationInfo = New InstallationInfoRetriever
        CopyCommand = New Comando(AddressOf Copy)

        InitializeComponent()

        DataContext = New Clon(Me)
        StartSize = New System.Windows.Size(700, 500)
        AcceptIconVisible = False
        MostrarBtnCancelar = False
        BtnAceptarSoloCierra = True
    End Sub

End Class
End Namespace
