' Creates a new project. The new-project dialog supplies a path, and the panel then closes the
' current file and opens that path through the App stored by EstablecerDataContext.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Shapes

Imports DorsaVel
Imports DorsaVel.Controls
Imports DorsaVel.misControles
Imports ValmeZo.Language.Literals
Imports ValmeZo


Namespace View
Partial Public Class PanelNuevo
    Inherits Controls.PanelArchivo

    Private App As App
    Public Overloads Sub EstablecerDataContext(app As App)
        Me.App = app
        Me.DataContext = New TwoWayViewModelClon(Of App)(app, Me)
    End Sub

    Public Property NuevoCommand As New Comando(AddressOf NuevoProyecto)

    Public Function NuevoProyecto() As Boolean
        Dim path = PanelNewProject.Show()
        If path IsNot Nothing Then
            RaiseCerrarArchivo()
            Me.App.AbrirProyecto(path)
        End If
        ' Returns False even when a project was opened.
        Return False
    End Function
End Class
End Namespace
