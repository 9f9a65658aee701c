' Edits an Amazon key through a CronoClone copy. The original key is overwritten only when
' GuardarCambios round-trips the copy through CronoSerialize and CronoDeserializeInto. The shared
' Show opens the panel as a window.
Imports System.Windows
Imports ValmeZo
Imports Crono.Sql

Namespace Paneles
Public Class PanelAmazonKey : Inherits PanelBase

	Public ReadOnly Property Key As IAmazonKey

	Private ReadOnly SourceKey As IAmazonKey

	Private Sub New(amazonKey As IAmazonKey)
		MyBase.New("Amazon key")

		Me.SourceKey = amazonKey
		Me._Key = Me.SourceKey.CronoClone
		Me.InitializeComponent()
		Me.StartSize = New Size(Me.MinWidth, Me.MinHeight)
		Me.MostrarBtnCancelar = False
		Me.IsHeightSizable = False
		Me.IsWidthSizable = False
		Me.DataContext = New Clon(Me)
	End Sub

	Public Overrides Function GuardarCambios() As Boolean
		' Save always returns True, and no field is checked before the copy is written back.
		Me.Key.CronoSerialize.CronoDeserializeInto(Me.SourceKey, Nothing)
		Return True
	End Function

	Public Shared Function Show(amazonKey As IAmazonKey) As Boolean
		Return VentanaBase.MostrarVentana(New PanelAmazonKey(amazonKey))
	End Function

End Class
End Namespace
