' Dialog for Calendas credentials that binds its view model to an ICalendasToken. It opens at
' minimum size and cannot be resized. ValidateTokenCommand passes the current Token to the
' validation call and shows either the result or the exception in a message box.
Imports System.Windows
Imports Sydadex.API.Calendas
Imports ValmeZo
Imports ValmeZo.Language

Namespace Paneles
Partial Public Class PanelCalendasToken
    Inherits PanelBase

    <ModelProperty> Public Property Token As String
    Public Shared Property VisitCalendasSiteCommand As New Comando(Sub() Uris.Calendas.Start)
    Public ReadOnly Property ValidateTokenCommand As New Comando(Sub() Me.ValidateToken)

    Private Sub ValidateToken()
        Try
            ' Errors from validation are caught and shown, so the command never throws out of the
            ' dialog.
            UserInteraction.Box(Statics.Calendas.ValidateToken(Token))
        Catch ex As Exception
            UserInteraction.Box(ex)
        End Try
    End Sub

    Private Sub New(calendas As ICalendasToken)
        MyBase.New(Literals.CalendasCredentials)
        InitializeComponent()
        MyBase.StartSize = New Size(MyBase.MinWidth, MyBase.MinHeight)
        Me.IsHeightSizable = False
        Me.IsWidthSizable = False
        EstablecerViewModel(calendas, False)
    End Sub
    Public Shared Function Show(calendas As ICalendasToken) As Boolean
        Return VentanaBase.MostrarVentana(New PanelCalendasToken(calendas))
    End Function
End Class
End Namespace
