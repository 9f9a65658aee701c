' This code hosts a file in an editor tab and keeps the file's state in the FileViewModel set as
' DataContext. A subclass must assign Editor in Inicializar. The base constructor calls
' Inicializar first and only then subscribes to environment events. The editor background follows
' the active environment's colour: the constructor subscribes to it, OnEntornoActivoCambiado moves
' that subscription when the active environment changes, and ClearResources removes it. Editor
' events push the Modified flag into the view model and re-raise cursor moves. FileEditorMD wires
' a markdown editor, its view model and its ribbon actions onto this base.
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Markup
Imports System.Windows.Media
Imports Alternet.Editor.Wpf
Imports ValmeZo
Imports DevExpress.Xpf.Docking
Imports DorsaVel

Namespace View
Public MustInherit Class FileEditorBase
    Inherits TabBase
    Implements IFileEditor

    ''' <summary>
    ''' The property is registered without metadata, so it has no default value callback, and
    ''' Shadows hides the inherited member of the same name.
    ''' </summary>
    Public Shared Shadows ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(FileEditorBase))
    Public Shared Shadows ReadOnly IsReadOnlyProperty As DependencyProperty = DependencyProperty.Register("IsReadOnly", GetType(Boolean), GetType(FileEditorBase))
    Public Shadows Property Text As String
        Get
            Return GetValue(TextProperty)
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

    Public Shadows Property IsReadOnly As Boolean
        Get
            Return GetValue(IsReadOnlyProperty)
        End Get
        Set(value As Boolean)
            SetValue(IsReadOnlyProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The flag read here is kept in sync by Editor_ModifiedChanged.
    ''' </summary>
    Public Overrides Function EstaModificado() As Boolean
        Return ViewModel.Modificado
    End Function

    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to whatever control a subclass assigns in
    ''' Inicializar.
    ''' </summary>
    Protected Friend WithEvents Editor As DorsaVel.Controls.EditorSydadexSQL
    Friend Event CursorMovido()

    Public ReadOnly Property File As IO.FileInfo Implements IFileEditor.File
        Get
            Return ViewModel.FileInfo
        End Get
    End Property

    ''' <summary>
    ''' Casts DataContext implicitly, so it returns Nothing while DataContext is unset and fails if
    ''' DataContext holds a different type.
    ''' </summary>
    Private Function ViewModel() As FileViewModel
        Return DataContext
    End Function

    Public Sub New(f As IO.FileInfo, ByVal app As App)
        MyBase.New
        ' Necesitamos tener inicializado el editor cuanto antes para poder suscribirnos a sus eventos
        Inicializar()
        ' The null-conditional chain skips the subscription when there is no project or no active
        ' environment; the current colour is applied at once so the editor does not wait for a
        ' change.
        If app?.Proyecto?.EntornoActivo IsNot Nothing Then
            AddHandler app.Proyecto.EntornoActivo.BackgroundColorChanged, AddressOf ActualizarBackGround
            ActualizarBackGround(app.Proyecto.EntornoActivo.BackgroundColor)
        End If
        AddHandler app.Proyecto.Entornos.EntornoActivoCambiado, AddressOf OnEntornoActivoCambiado
    End Sub

    ''' <summary>
    ''' Unsubscribes from the old environment before subscribing to the new one, so only the active
    ''' environment recolours the editor, and then applies the new colour immediately.
    ''' </summary>
    Private Sub OnEntornoActivoCambiado(e As EntornoActivoCambiadoEventArgs)
        If e.OldEntorno IsNot Nothing Then
            RemoveHandler e.OldEntorno.BackgroundColorChanged, AddressOf ActualizarBackGround
        End If
        If e.NewEntorno IsNot Nothing Then
            AddHandler e.NewEntorno.BackgroundColorChanged, AddressOf ActualizarBackGround
            ActualizarBackGround(e.NewEntorno.BackgroundColor)
        End If
    End Sub

    ''' <summary>
    ''' The view model calls this when the tab closes, so the project no longer holds and recolours
    ''' this editor.
    ''' </summary>
    Friend Sub ClearResources()
        RemoveHandler ViewModel.Project.Entornos.EntornoActivoCambiado, AddressOf OnEntornoActivoCambiado
        If ViewModel.Project.EntornoActivo IsNot Nothing Then RemoveHandler ViewModel.Project.EntornoActivo.BackgroundColorChanged, AddressOf ActualizarBackGround
    End Sub

    Protected Overridable Sub ActualizarBackGround(newColor As NamedColor)
        ' Editor is Nothing until Inicializar assigns it, so early colour changes are dropped; a
        ' new brush is built on each change.
        If Editor IsNot Nothing Then Editor.Background = New SolidColorBrush(newColor.ToMediaColor)
    End Sub

    Public MustOverride Sub Inicializar()

    Private Sub ActualizarLineaSeleccionada() Handles Me.Loaded


    End Sub

    ''' <summary>
    ''' Does nothing when no editor is assigned; focusing after the jump lets the user type at that
    ''' line.
    ''' </summary>
    Public Sub IrALinea(num As Integer)
        If Editor IsNot Nothing Then
            Editor.GoToLine(num)
            Editor.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Only tabs backed by a FileInfo are saved.
    ''' </summary>
    Public Overrides Function DebeGuardarse() As Boolean
        Return File IsNot Nothing
    End Function

    ''' <summary>
    ''' For example, a file named query.sql gives ".SQL"; with no file the result is Nothing.
    ''' </summary>
    Public Function Extension() As String
        If File IsNot Nothing Then Return File.Extension.ToUpperInvariant()
        Return Nothing
    End Function

#Region "Editor Events"

    Private Sub Editor_ModifiedChanged(sender As Object, e As EventArgs) Handles Editor.ModifiedChanged
        ' Changes raised before the control is loaded do not reach the view model.
        If IsLoaded Then
            ViewModel.Modificado = CType(Editor.Source, IEdit).Modified
        End If
    End Sub

    Private Sub Editor_SourceStateChanged() Handles Editor.SourceStateChanged
        RaiseEvent CursorMovido()
    End Sub

#End Region

    Public Overrides Function ToString() As String
        ' The null-conditional keeps this usable before DataContext is set; it then yields the
        ' base text followed by ": ".
        Return $"{MyBase.ToString()}: {ViewModel()?.Titulo}"
    End Function

End Class

Public Class FileEditorMD

    Inherits FileEditorBase
    Public Event IsSelectedChanged As EventHandler
    Private ReadOnly App As App

    ''' <summary>
    ''' Re-raises the selection change as a public event that carries no state.
    ''' </summary>
    Protected Overrides Sub OnIsSelectedChanged(oldValue As Boolean, newValue As Boolean)
        MyBase.OnIsSelectedChanged(oldValue, newValue)
        RaiseEvent IsSelectedChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Runs inside the base constructor, before this class's constructor body, so the App field is
    ''' still unset here.
    ''' </summary>
    Public Overrides Sub Inicializar()
        InitializeComponent()
        Editor = MarkdownEditor
    End Sub

    ''' <summary>
    ''' Order matters: the base constructor assigns Editor, then the project goes to the editor,
    ''' then the view model is created with this tab, then the ribbon is created.
    ''' </summary>
    Public Sub New(fi As IO.FileInfo, ByVal App As App)
        MyBase.New(fi, App)
        Me.App = App
        InitializeComponent()
        MarkdownEditor.Project = App.Proyecto
        DataContext = New FileMDViewModel(Me, fi, App)
        Me.BotonesAcciones = New RibbonAccionesEjectuarMD(Me)
    End Sub

End Class
End Namespace
