' Shows the given text in a read-only editor inside a dialog with no accept or cancel button,
' offering only a command that copies the text.
Imports DorsaVel.Controls
Imports System.Windows.Markup

Namespace Paneles
Public Class PanelSql
  Inherits PanelBase

  Public Shared Sub Abrir(sql As String)
    VentanaBase.MostrarVentana(New PanelSql(sql))
  End Sub
  Sub New(texto As String)
    MyBase.New("Crono")
    InitializeComponent()

    editor.Text = texto
    editor.ReadOnly = True

    AcceptIconVisible = False
    MostrarBtnCancelar = False
  End Sub

  Property CopiarCommand As Comando = New Comando(AddressOf Copiar)

  Private Sub Copiar
    SystemClipboard.Copy(editor.Text)
  End Sub
End Class
End Namespace
