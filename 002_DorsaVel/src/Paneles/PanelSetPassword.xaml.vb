' Asks for a password twice in a modal dialog: Show creates the panel, displays it and returns the
' typed password only when the dialog reports acceptance, otherwise the cancelled result.
Imports System.Windows
Imports ValmeZo
Imports ValmeZo.Language
Imports DorsaVel.Controls
Imports DorsaVel.Windows
Imports DevExpress.Xpf.Ribbon
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.NavBar

Namespace Paneles
Public Class PanelSetPassword
  Inherits PanelBase
  Public Shared Function Show() As PanelResult(Of String)
    Dim accessLevel = New PanelSetPassword()

    If VentanaBase.MostrarVentana(accessLevel) = True Then

      Return New PanelResult(Of String)(accessLevel.Password, True)
    Else
      Return PanelResult(Of String).Cancelled
    End If
  End Function

  Property Password As String
  Property PasswordConfirmation As String

  Private Sub New()
    MyBase.New(Literals.DocumentPassword)
    InitializeComponent()

    Me.StartSize = New Size(MinWidth, MinHeight)
    Me.DataContext = New Clon(Me)

    Me.IsHeightSizable = False

    AcceptIconVisible = False
  End Sub

  Public Overrides Function GuardarCambios() As Boolean
    ' Two empty or Nothing entries compare equal here, so a blank password is accepted.
    If Password = PasswordConfirmation Then
      Return True
    Else
      Box(Literals.ThePasswordsDoNotMatch)
      Return False
    End If
  End Function
End Class
End Namespace
