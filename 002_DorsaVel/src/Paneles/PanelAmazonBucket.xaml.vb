' Edits a CronoClone copy of an S3 bucket. Changes reach the caller's bucket only when
' GuardarCambios serializes the copy and deserializes it into the source. Show returns whatever
' MostrarVentana reports.
Imports System.Windows
Imports ValmeZo
Imports Crono.Sql

Namespace Paneles
Public Class PanelAmazonBucket : Inherits PanelBase

	Public ReadOnly Property Bucket As IAmazonS3Bucket

	Private ReadOnly SourceBucket As IAmazonS3Bucket

	Private Sub New(bucket As IAmazonS3Bucket)
		MyBase.New("Amazon bucket")

		Me.SourceBucket = bucket
		Me._Bucket = Me.SourceBucket.CronoClone
		Me.InitializeComponent()
		Me.StartSize = New Size(Me.MinWidth, Me.MinHeight)
		Me.MostrarBtnCancelar = False
		Me.IsHeightSizable = False
		Me.IsWidthSizable = False
		Me.DataContext = New Clon(Me)
	End Sub

	Public Overrides Function GuardarCambios() As Boolean
		' There is no validation here, so saving always succeeds once the copy has been written
		' back.
		Me.Bucket.CronoSerialize.CronoDeserializeInto(Me.SourceBucket, Nothing)
		Return True
	End Function

	Public Shared Function Show(bucket As IAmazonS3Bucket) As Boolean
		Return VentanaBase.MostrarVentana(New PanelAmazonBucket(bucket))
	End Function

End Class
End Namespace
