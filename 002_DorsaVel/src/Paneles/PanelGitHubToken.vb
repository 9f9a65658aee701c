' Displays a GitHub token for editing, with a command that reports the token's Verify result in a
' message box. Show returns whatever MostrarVentana returns for the window.
Imports System.Windows
Imports DralaZa

Namespace Paneles
Public Class PanelGitHubToken
	Inherits PanelBase

#Region "Propiedades"
  Public ReadOnly Property GitHubToken As DralaZa.GitHubToken
#End Region

#Region "Constructores"
  Private Sub New(token As DralaZa.GitHubToken)
    MyBase.New(ValmeZo.Language.Literals.Credentials)
    InitializeComponent
    _GitHubToken = token
    StartSize = New Size(MinWidth, MinHeight)
    MostrarBtnCancelar = False
    BtnAceptarSoloCierra = True
    IsHeightSizable = False
    IsWidthSizable = False
    DataContext = New Clon(Me)
  End Sub
  Private Sub Verify()
    ' Verify runs against the GitHubToken instance passed to Show, so a check uses whatever values
    ' are currently set on that object.
    Common.UserInteraction.Box(GitHubToken.Verify)
  End Sub
  Public Shared Function Show(token As DralaZa.GitHubToken) As Boolean
    Return VentanaBase.MostrarVentana(new PanelGitHubToken(token))
  End Function

#End Region

#Region "Comandos"
  Public ReadOnly Property VerifyCommand As Comando = New Comando(AddressOf Verify)
#End Region

End Class
End Namespace
