' This SQL tab builds on FileEditorBase, whose constructor calls Inicializar so that SyntaxEditor
' becomes the shared Editor. The constructor then hands delegates to the result tabs. The
' row-count delegate re-raises NumRegistrosVisiblesChanged. The export delegates write the process
' status into App and notify its clone. GetSelectedCode decides which text is run: the selection,
' or the whole document when nothing is selected.
Imports System.Windows
Imports ValmeZo
Imports Sydadex.Sql

Namespace View
Partial Public Class FileEditorSQL
    Inherits FileEditorBase
    Public Event NumRegistrosVisiblesChanged As EventHandler

    Private Sub RaiseNumRegistrosVisiblesChanged(sender As Object, e As RoutedEventArgs)
        RaiseEvent NumRegistrosVisiblesChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The count comes from the result tabs, not from the editor.
    ''' </summary>
    Friend Function GetVisibleRowCount() As Integer
        Return TabsResultado.RowCount()
    End Function

    Public Event IsSelectedChanged As EventHandler
    Private ReadOnly App As App

    Protected Overrides Sub OnIsSelectedChanged(oldValue As Boolean, newValue As Boolean)
        MyBase.OnIsSelectedChanged(oldValue, newValue)
        RaiseEvent IsSelectedChanged(Me, EventArgs.Empty)
    End Sub


    Public Overrides Sub Inicializar()
        InitializeComponent()
        Editor = SyntaxEditor
    End Sub

    ''' <summary>
    ''' Runs after Inicializar has assigned Editor in the base constructor, so the project and
    ''' result-tab delegates are wired onto controls that already exist.
    ''' </summary>
    Public Sub New(fi As IO.FileInfo, ByVal App As App)
        MyBase.New(fi, App)
        Me.App = App
        InitializeComponent()
        SyntaxEditor.Project = App.Proyecto
        TabsResultado.GridRowsChangedDelegate = AddressOf RaiseNumRegistrosVisiblesChanged
        TabsResultado.ExportStartedDelegate = AddressOf OnExportStarted
        TabsResultado.ExportFinishedDelegate = AddressOf OnExportFinished
        DataContext = New FileSQLViewModel(Me, fi, App)
        Me.BotonesAcciones = New RibbonAccionesEjecutarSQL(Me)
    End Sub

    Public Function IsSomethingSelected() As Boolean
        Return Not SyntaxEditor.Selection.IsEmpty
    End Function

    ''' <summary>
    ''' With no selection, the whole text minus its YAML header is returned. With "SELECT 1"
    ''' selected and Ctrl held, the result is "BEGIN", a line break, "SELECT 1", a line break,
    ''' "END". The string converts implicitly to SqlString on return.
    ''' </summary>
    Public Function GetSelectedCode() As SqlString
        Dim textoEditado = SyntaxEditor.Selection.SelectedText
        If textoEditado.IsNullOrEmpty() Then
            textoEditado = SyntaxEditor.Text().RemoveYamlHeader()
        Else
            If Device.IsControlKeyDown Then
                textoEditado = $"BEGIN{vbCrLf}{textoEditado}{vbCrLf}END"
            End If
        End If
        Return textoEditado
    End Function

    Public Sub OnExportStarted(sender As Object, e As EventArgs)
        App.ProcessName = ValmeZo.Language.Literals.GeneratingFile
        App.ProcessProgress = -1
        ' Tells bindings on the clone that App's status properties changed.
        CType(App, DorsaVel.IClonado).Clon.NotifySomePropertiesMightHaveChanged()
    End Sub

    Public Sub OnExportFinished(sender As Object, e As EventArgs)
        ' Only the process name is cleared; ProcessProgress keeps its last value.
        App.ProcessName = Nothing
        CType(App, DorsaVel.IClonado).Clon.NotifySomePropertiesMightHaveChanged()
    End Sub

End Class

End Namespace
