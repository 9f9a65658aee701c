Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports ValmeZo
Imports ValmeZo.Language
Imports DorsaVel
Imports DorsaVel.Paneles
Namespace View
Partial Public Class PanelLog
	Inherits PanelBase
	''' <summary>
	''' Shows the outcome of one job run: start and end times, a success flag and two log texts,
	''' with a duration derived from the times. The constructor wraps the job and this panel in a
	''' ViewModelClon as DataContext, then copies both log texts into their rich-text boxes, picks
	''' the result icon and leaves only a closing accept button.
	''' </summary>
	<ModelProperty> Public Property FechaInicio As DateTime
	<ModelProperty> Public Property FechaFin As DateTime
	<ModelProperty> Public Property ResultadoOK As Boolean
	<ModelProperty> Public Property RegistroCompleto As String
	<ModelProperty> Public Property RegistroDetalladoCompleto As String
	Private ReadOnly Job As JobAction
	Friend Sub New(jobItem As JobAction)
		MyBase.New(Literals.Log)
		Me.InitializeComponent()
		Me.Job = jobItem
		Me.DataContext = New ViewModelClon(Of JobAction)(jobItem, Me)

		' Text and icon are read once, right after DataContext is set; later property changes
		' don't refresh them.
		TextRegistro.Document.Blocks.Clear()
		TextRegistro.Document.Blocks.Add(New Paragraph(New Run(RegistroCompleto)))
		TextRegistroDetallado.Document.Blocks.Clear()
		TextRegistroDetallado.Document.Blocks.Add(New Paragraph(New Run(RegistroDetalladoCompleto)))
		' False, including the default, shows IcoDelete.
		ImgResultado.Source = If(ResultadoOK, ImagenesEtl.Check, ImagenesEtl.IcoDelete)

		Me.AcceptIconVisible = False
		Me.BtnAceptarSoloCierra = True
		Me.MostrarBtnCancelar = False
	End Sub

	''' <summary>
	''' Example: start 10:00:00, end 10:01:30 gives 90. Negative if FechaFin precedes FechaInicio.
	''' </summary>
	Public ReadOnly Property DuracionEnSegundos As Double
		Get
			' TotalSeconds keeps fractions, so 500 ms gives 0.5.
			Return FechaFin.Subtract(FechaInicio).TotalSeconds
		End Get
	End Property

End Class
End Namespace
