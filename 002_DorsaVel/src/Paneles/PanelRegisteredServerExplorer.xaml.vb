' Opens a window for browsing the content of one registered server, limited to BACO and CCO files.
' The window has no Cancel button, and its OK button only closes it.
Imports ValmeZo
Imports ValmeZo.Language
Imports System.Windows
Namespace Paneles
Partial Public Class PanelRegisteredServerExplorer : Inherits PanelBase

    Public Property Server As RegisteredServer
    Public ReadOnly Property Extensions As IEnumerable(Of FileExtensions) = {FileExtensions.BACO, FileExtensions.CCO}

    Private Sub New(sv As RegisteredServer)
        MyBase.New(Literals.ServerExplorer)
        InitializeComponent()
        Me.Server = sv
        DataContext = New Clon(Me)

        StartSize = New Size(500, 550)
        AcceptIconVisible = False
        MostrarBtnCancelar = False
        BtnAceptarSoloCierra = True
    End Sub

    Public Shared Sub Show(sv As RegisteredServer)
        VentanaBase.MostrarVentana(New PanelRegisteredServerExplorer(sv))
    End Sub

End Class
End Namespace
