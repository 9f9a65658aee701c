' Single-line text prompt. PreguntarTexto shows it and returns the typed text if it is accepted,
' otherwise the default. Create only builds the panel, leaving showing it and reading Texto to the
' caller.
#Region "Imports"
Imports System.Windows
#End Region

Namespace Paneles
Public Class PanelCampoTexto
    Inherits PanelBase
#Region "Properties"
    Public Property Texto As String
    Public Property Descripcion As String
#End Region
#Region "Constructor privado"
    Private Sub New(textoDescripcion As String, titulo As String, defaultValue As String)
        MyBase.New(titulo)
        InitializeComponent()
        Texto = defaultValue
        Me.Descripcion = textoDescripcion
        ' Fixed start size; the height is also locked below.
        Me.StartSize = New Size(375, 90)
        ' The view is bound to a Clon of the panel rather than to the panel itself.
        Me.DataContext = New Clon(Me)
        Me.IsHeightSizable = False
        Me.AcceptIconVisible = False
    End Sub
#End Region
    Public Shared Function Create(descripcion As String, Optional titulo As String = "Crono", Optional defaultValue As String = "") As PanelCampoTexto
        Return New PanelCampoTexto(descripcion, titulo, defaultValue)
    End Function
#Region "Shared"
    Public Shared Function PreguntarTexto(descripcion As String, Optional titulo As String = "Crono", Optional defaultValue As String = "") As String
        Dim w As New PanelCampoTexto(descripcion, titulo, defaultValue)
        If VentanaBase.MostrarVentana(w) Then
            Return w.Texto
        Else
            ' Cancelling returns defaultValue, so the caller cannot tell a cancel from an
            ' accepted, unchanged value.
            Return defaultValue
        End If
    End Function
#End Region
End Class
End Namespace
