' Opens an ETL project, either from a folder picker or from the recent-projects list, and hands
' the chosen location to the App. EstablecerDataContext must run before either command, because
' both call through the stored App.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Collections.ObjectModel

Imports DorsaVel
Imports DorsaVel.Controls
Imports DorsaVel.misControles
Imports ValmeZo.Language.Literals
Imports ValmeZo


Namespace View
Partial Public Class PanelAbrir
    Inherits Controls.PanelArchivo
    Implements Controls.IPanelAbrir

    Private App As App

    Public Property ProyectosRecientes As ObservableCollection(Of EtlRecentProject)

    ''' <summary>
    ''' Stores the App for the commands and loads the recent list from the user properties before
    ''' the data context is set.
    ''' </summary>
    Public Overloads Sub EstablecerDataContext(app As App)
        Me.App = app
        ProyectosRecientes = Application.UserProperties.RecentFiles
        Me.DataContext = New DorsaVel.Clon(Me)
    End Sub

    Public Property AbrirCommand As New Comando(AddressOf AbrirProyecto)
    Public Property AbrirRecienteCommand As New Comando(AddressOf AbrirReciente) Implements Controls.IPanelAbrir.AbrirRecienteCommand

    ''' <summary>
    ''' Returns True only when a location was handed to App. Cancelling the picker or declining
    ''' creation returns False, but the close event is already raised once any folder is picked.
    ''' </summary>
    Public Function AbrirProyecto() As Boolean
        Dim dir = SelectFolderDialog.SelectFolder(New SelectFolderDialogOptions With {.Title = ValmeZo.Language.Literals.OpenProject})
        If dir IsNot Nothing Then
            RaiseCerrarArchivo()
            If dir.IsEtlProjectDirectory Then
                Me.App.AbrirProyecto(dir)
                Return True
            ElseIf UserInteraction.Question(NoProjectExistsInTheSelectedPathAskCreateItNow) Then
                Me.App.AbrirProyecto(dir)
                Return True
            End If
        End If
        Return False
    End Function
    Public Sub AbrirReciente(reciente As EtlRecentProject)
        Try
            RaiseCerrarArchivo()
            Me.App.AbrirProyecto(reciente.ObtenerObjetoReciente)
        Catch ex As Exception
            ' Errors are reported only when their message is not empty; otherwise they are
            ' swallowed.
            If Not String.IsNullOrEmpty(ex.Message) Then UserInteraction.Box(ex.Message)
        End Try
    End Sub
End Class
End Namespace
