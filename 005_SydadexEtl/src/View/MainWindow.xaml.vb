' Code-behind for the main window. The constructor creates one App and hands it to the code view,
' the view model and the open and new panels, so they all share the same application state. Tab
' changes in the code view are re-raised as this window's own event. Closing is cancelled while
' the view model reports that the project cannot be closed, and each activation checks open files
' for outside changes.
Imports Sydadex.Etl.View
Imports DorsaVel
Imports MindFusion.Diagramming.Wpf
Imports DevExpress.Xpf.Ribbon
Imports System.ComponentModel

Namespace View
Partial Public Class MainWindow
    Inherits MainWindowBase

    Public Overrides ReadOnly Property IsAnyDocumentOpened As Boolean
        Get
            ' The null-conditional makes this False when the view model is not yet set and when no
            ' project is loaded.
            Return Me.MainViewModel?.Project IsNot Nothing
        End Get
    End Property

    Friend Event SelectedTabChanged(newSelected As TabBase, oldSelected As TabBase)
    Friend ReadOnly MainViewModel As MainViewModel

    Public Sub New()
        InitializeComponent()
        Dim App As New App
        Me.CodeView.App = App
        Me.MainViewModel = New MainViewModel(App, Me)
        Me.DataContext = Me.MainViewModel
        Me.PanelAbrir.EstablecerDataContext(App)
        Me.PanelNuevo.EstablecerDataContext(App)
    End Sub

    Private Sub RaiseTabSeleccionadoCambiado(newSelected As TabBase, oldSelected As TabBase) Handles CodeView.SelectedTabChanged
        RaiseEvent SelectedTabChanged(newSelected, oldSelected)
    End Sub

    Public Function TabSeleccionado()
        Return Me.CodeView.TabSeleccionado
    End Function

    Private Sub OnSubjectMouseRightDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True
    End Sub

    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        e.Cancel = Not Me.MainViewModel.CanCloseProject()
    End Sub

    Private Sub Window_Activated(sender As Object, e As EventArgs) Handles MainWindow.Activated
        If Me.CodeView IsNot Nothing Then
            Me.CodeView.RevisarModificacionesExternas()
        End If
    End Sub

    ''' <summary>
    ''' The command parameter must be an SydadexFile.
    ''' </summary>
    Public Property AbrirSydadexFileCommand = New Comando(Sub(sydadexFile As SydadexFile) AbrirSydadexFile(sydadexFile))

    Private Sub AbrirSydadexFile(sydadexFile As SydadexFile)
        ' Does nothing when MainWindow or its CodeView is Nothing.
        Me.MainWindow?.CodeView?.AbrirEnEditor(sydadexFile)
    End Sub

    ' The named elements (MainWindow, Ribbon, CodeView, trees, panels...) are declared by MainWindow.xaml.
End Class
End Namespace
