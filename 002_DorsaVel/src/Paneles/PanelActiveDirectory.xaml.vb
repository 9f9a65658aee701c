' Lets the user pick a user name. The panel either edits its own properties through a Clon or uses
' a supplied IUser as its view model. Saving is refused with a message while Name is empty.
Imports System.Windows
Imports ValmeZo

Namespace Paneles
Public Class PanelActiveDirectory : Inherits PanelBase
	<ModelProperty> Public Property FullName As String
	<ModelProperty> Public Property Name As String

	Private Readonly User As IUser

	Public Sub New(usu As IUser)
		MyBase.New(ValmeZo.Language.Literals.UserSelection)

		Me.InitializeComponent()

		If usu Is Nothing Then
			Me.DataContext = New Clon(Me)
		Else
			Me.User = usu
			Me.EstablecerViewModel(usu, False)
		End If

		Me.StartSize = New Size(700, 500)
		Me.AcceptIconVisible = False
	End Sub

	Public Overrides Function GuardarCambios() As Boolean
		' A null or empty Name blocks the base save entirely.
		If Not String.IsNullOrEmpty(Me.Name) Then
			Return MyBase.GuardarCambios()
		Else
			UserInteraction.Box(ValmeZo.Language.Literals.YouMustSelectAUser)
			Return False
		End If
	End Function

End Class
End Namespace
