' Keeps the format passed in and binds it through a Clon data context, in a dialog that cannot be
' resized and hides the accept icon.
Imports ValmeZo.Language.Literals

Namespace Paneles
''' <summary>
''' Lógica de interacción para PanelSeleccionFormato.xaml
''' </summary>
Partial Public Class PanelSeleccionFormato
    Inherits PanelBase

    Public Property Format As Common.IFormat

    Sub New(format As Common.IFormat)
        MyBase.New(FormatSelection)
        InitializeComponent()
        Me.Format = format
        DataContext = New Clon(Me)
        AcceptIconVisible = False
        IsHeightSizable = False
        IsWidthSizable = False
    End Sub
End Class
End Namespace
