' Builds a fixed-size about panel with neither an accept nor a cancel button, bound to a Clon of
' itself. Holding Control and Shift while it is created throws an intentional CronoException
' instead.
Imports System.Windows
Imports ValmeZo
Imports Crono.Sql

Namespace Paneles
Public Class PanelAcercaDe : Inherits PanelBase

	Public Property OpcionesAvanzadas As Boolean

	Public Sub New(opcionesAvanzadas As Boolean)
		MyBase.New(ValmeZo.Language.Literals.AboutCrono)

		Me.OpcionesAvanzadas = opcionesAvanzadas

		Me.InitializeComponent()

		Me.IsWidthSizable = False
		Me.IsHeightSizable = False
		Me.MostrarBtnAceptar = False
		Me.MostrarBtnCancelar = False
		Me.DataContext = New Clon(Me)

		If Device.IsControlShiftKeyDown Then
			Throw New CronoException(ValmeZo.Language.Literals.IntentionallyCausedError)
		End If
	End Sub

End Class
End Namespace
