Imports ValmeZo
Imports Sydadex.Sql
Imports System.Windows
Namespace Paneles
Partial Public Class PanelRegisteredJob
    Inherits PanelBase

    <ModelProperty>
    Public Shadows Property Name As String
    <ModelProperty>
    Public Property File As IO.FileInfo
    ''' <summary>
    ''' Only the job extension is offered.
    ''' </summary>
    Public ReadOnly Property JobExtensions As IEnumerable(Of FileExtensions) = {FileExtensions.Job}

    ''' <summary>
    ''' Private, so panels are only built through Show, which supplies an IRegisteredJob.
    ''' </summary>
    Private Sub New(registeredJob As Object)
        MyBase.New(ValmeZo.Language.Literals.Job)
        InitializeComponent()
        ' Together with the cleared flags below, this keeps the panel at 400 by 100.
        StartSize = New Size(400, 100)
        IsHeightSizable = False
        IsWidthSizable = False
        AcceptIconVisible = False
        EstablecerViewModel(registeredJob, False)
    End Sub

    ''' <summary>
    ''' Name is checked before File. The first missing value is reported and the method returns
    ''' False.
    ''' </summary>
    Public Overrides Function GuardarCambios() As Boolean
        If Name.IsNullOrEmpty() Then
            Box(ValmeZo.Language.Literals.TheJobMustBeNamed)
        ElseIf File Is Nothing Then
            Box(ValmeZo.Language.Literals.AFileToExecuteMustBeSelected)
        Else
            ' With both values present, saving and its result are left to the base class.
            Return MyBase.GuardarCambios()
        End If
        ' Reached after either message, so nothing is saved.
        Return False
    End Function

    Public Shared Function Show(job As IRegisteredJob) As Boolean
        ' Returns whatever MostrarVentana reports for the new panel.
        Return VentanaBase.MostrarVentana(New PanelRegisteredJob(job))
    End Function
End Class
End Namespace
