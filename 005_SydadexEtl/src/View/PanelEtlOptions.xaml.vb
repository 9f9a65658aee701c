' Shows a dialog that edits a copy of a set of ETL options and hands that copy back only when the
' user accepts. The constructor makes the copy, fixes the window size and binds the panel to a
' `Clon` wrapper. `Show` decides whether the caller gets the edited copy or its own object.
' `GuardarCambios` refuses acceptance until the copy passes `CheckFields`.
Imports System.ComponentModel
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
Imports DorsaVel
Imports DorsaVel.Paneles
Namespace View
Public Class PanelEtlOptions
	Inherits PanelBase
	Public ReadOnly Property EtlOptions As IEtlOptions
    Public Sub New(options As IEtlOptions)
        MyBase.New(Literals.EtlOptions)
        Me.InitializeComponent()
        ' The panel edits whatever SydadexClone returns, never the argument itself.
        _EtlOptions = options.SydadexClone
        ' The window opens at its minimum dimensions, and the two flags below hold it there.
        Me.StartSize = New System.Windows.Size(Me.MinWidth, Me.MinHeight)
        Me.IsHeightSizable = False
        Me.IsWidthSizable = False
        Me.AcceptIconVisible = False
        Me.DataContext = New Clon(Me)
    End Sub

    ''' <summary>
    ''' A cancelled dialog returns the caller's own object unchanged, so callers can assign the
    ''' result either way.
    ''' </summary>
    Public Shared Function Show(options As IEtlOptions) As IEtlOptions
        Dim panel As New PanelEtlOptions(options)
        If panel.MostrarVentana() Then
            Return panel.EtlOptions
        Else
            Return options
        End If
    End Function

    Public Overrides Function GuardarCambios() As Boolean
        Dim check = EtlOptions.CheckFields()
        ' Any result other than `Correct`, warnings included, is displayed with `Box` and refuses
        ' the save.
        If check.ResultType <> ExecutionResultType.Correct Then
            Box(check)
            Return False
        End If
        Return True
    End Function

    Private Sub TextBlock_PreviewMouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)

    End Sub
End Class
End Namespace
