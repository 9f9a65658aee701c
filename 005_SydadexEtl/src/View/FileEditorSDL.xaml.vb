' This tab edits an SDL job. It implements IFileEditor directly rather than through
' FileEditorBase. Both constructors go through Initialize, which creates the view model, takes the
' engine context from the project and builds the ribbon. Setting EngineContext forwards the
' context to SDLEditor through the property callback. The job-type constructor has no file; it
' creates a fresh object and copies its generated text into the view model.
Imports System.Windows
Imports ValmeZo

Namespace View
Partial Public Class FileEditorSDL
    Inherits TabBase
    Implements IFileEditor

    Public Shared Shadows ReadOnly EngineContextProperty As DependencyProperty =
      DependencyProperty.Register("EngineContext", GetType(EngineContext), GetType(FileEditorSDL),
      New FrameworkPropertyMetadata(AddressOf OnEngineContextChanged))

    Public Shadows Property EngineContext As EngineContext
        Get
            Return GetValue(EngineContextProperty)
        End Get
        Set(value As EngineContext)
            SetValue(EngineContextProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Fires on every change, including the first assignment in Initialize; it relies on SDLEditor
    ''' already existing, so InitializeComponent must run first.
    ''' </summary>
    Private Shared Sub OnEngineContextChanged(fe As FileEditorSDL, e As DependencyPropertyChangedEventArgs)
        fe.SDLEditor.EngineContext = e.NewValue
    End Sub


    Public ReadOnly Property File As IO.FileInfo Implements IFileEditor.File
        Get
            Return ViewModel.FileInfo
        End Get
    End Property

    Private Function ViewModel() As FileSDLViewModel
        Return DataContext
    End Function

    Public Sub New(f As IO.FileInfo, ByVal app As App)
        Initialize(f, app)
    End Sub

    ''' <summary>
    ''' Builds an unsaved job: no file is passed, and the view model's text is seeded from what
    ''' SDLEditor generates for the given type.
    ''' </summary>
    Public Sub New(jobType As Type, ByVal app As App)
        Initialize(Nothing, app)
        SDLEditor.CreateNewSDLObject(jobType)
        ViewModel().Texto = SDLEditor.SQL
    End Sub

    Private Sub Initialize(f As IO.FileInfo, ByVal app As App)
        InitializeComponent()
        DataContext = New FileSDLViewModel(Me, f, app)
        ' The job's property editors (queries, connections) run on the project's engine context.
        EngineContext = app.Proyecto?.EngineContext
        BotonesAcciones = New RibbonAccionesEjecutarSDL(Me)
    End Sub

    Public Overrides Function EstaModificado() As Boolean
        Return ViewModel.Modificado
    End Function

End Class
End Namespace
