' Modal dialog that asks for a single password. The constructor fills its properties from
' PanelPasswordFieldOptions, and Show returns the typed password or a cancelled result.
Imports ValmeZo
Namespace Paneles
Partial Public Class PanelPasswordField
    Inherits PanelBase

    Public Property Information As String
    Public Property Password As String
    Public Property FieldLabel As String

    Private Sub New(options As PanelPasswordFieldOptions)
        MyBase.New(options.WindowTitle)
        InitializeComponent()
        Information = options.Information
        Password = options.DefaultValue
        FieldLabel = options.FieldLabel
        StartSize = options.StartSize
        DataContext = New Clon(Me)
        IsHeightSizable = False
        AcceptIconVisible = False
    End Sub

    Public Shared Function Show(options As PanelPasswordFieldOptions) As PanelResult(Of String)
        Dim p As New PanelPasswordField(options)
        ' Password is read from the panel only when the window reports acceptance.
        If VentanaBase.MostrarVentana(p) Then
            Return New PanelResult(Of String)(p.Password, True)
        End If
        Return PanelResult(Of String).Cancelled()
    End Function
End Class
End Namespace
