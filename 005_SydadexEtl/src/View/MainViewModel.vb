' Backs the main window. It mirrors the project held by App, tracks which view is selected (files,
' jobs, tables, procedures, others, SQL editor or diagram) and supplies the grid rows for it,
' drives the preview editor for the selected row, and exposes the ribbon and grid commands. Change
' notices from App.Clon reach OnAppPropertyChanged, which assigns Project. The Project setter
' first asks CanCloseProject, then OnProjectChanged moves the event subscriptions to the new
' project and re-evaluates the commands. A selection flows from SelectedItem to SelectedFile to
' ChangePreviewInstruction, and every file-opening path switches to the SQL editor view before
' handing off to CodeView.
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading
Imports ValmeZo
Imports ValmeZo.AvailableViews
Imports ValmeZo.Model
Imports Sydadex.Etl.Model
Imports Sydadex.Sql
Imports DorsaVel
Imports DorsaVel.Paneles
Imports DevExpress.Xpf.Grid
Imports System.Text
Imports DorsaVel.DXFunctions
Imports TelviZoControls
Imports DevExpress.Xpf.Bars
Imports TelviZoControls.DockShowView

Namespace View

Public Class MainViewModel
    Inherits NotifyPropertyChanged

#Region "Properties"
    Public ReadOnly Property Title As String
        Get
            If Project IsNot Nothing Then Return Project.Carpeta.Name
            Return "TelviZo"
        End Get
    End Property

    Public ReadOnly Property TabSeleccionado As TabBase
        Get
            ' CType rather than TryCast, so a selected tab that is not a TabBase throws here. With
            ' no tab selected the result is Nothing.
            Return CType(MainWindow.TabSeleccionado, TabBase)
        End Get
    End Property

    Public ReadOnly Property TabViewModel As TabViewModelBase
        Get
            ' The null-conditional makes this Nothing when no tab is selected. SqlViewModel below
            ' uses TryCast, so tabs that are not SQL give Nothing instead of throwing.
            Return CType(TabSeleccionado?.DataContext, TabViewModelBase)
        End Get
    End Property

    Public ReadOnly Property SqlViewModel As FileSQLViewModel
        Get
            Return TryCast(TabViewModel, FileSQLViewModel)
        End Get
    End Property

    Public Function TextEditorSeleccionado() As FileEditorBase
        ' Yields an editor only while the SQL editor view is selected. In any other view it is
        ' Nothing even with a tab open, which blanks CursorPosition and disables EditorNotNothing.
        Return TryCast(If(SelectedView = AvailableViews.SQLEditor, TabSeleccionado, Nothing), FileEditorBase)
    End Function

    Public ReadOnly Property CursorPosition As String
        Get
            Dim f = TextEditorSeleccionado()
            If f?.Editor IsNot Nothing Then
                Return String.Format(Literals.LineParameterColumnParameter, f.Editor.Position.Y + 1, f.Editor.Position.X + 1)
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public Property ProcessName As String
        Get
            ' The value is stored on App. OnAppPropertyChanged re-raises it when App reports a
            ' change, so the setter's notification only covers writes made through this view
            ' model.
            Return App.ProcessName
        End Get
        Set(ByVal value As String)
            App.ProcessName = value
            RaisePropertyChanged("ProcessName")
        End Set
    End Property

    Public Property ProcessProgress As Double
        Get
            Return App.ProcessProgress
        End Get
        Set(ByVal value As Double)
            App.ProcessProgress = value
            RaisePropertyChanged("ProcessProgress")
        End Set
    End Property

    ''' <summary>
    ''' Starts True so the backstage is open at launch. A successful switch in the Project setter
    ''' closes it.
    ''' </summary>
    Private _IsBackStageViewOpen As Boolean = True

    Public Property IsBackStageViewOpen As Boolean
        Get
            Return _IsBackStageViewOpen
        End Get
        Set(value As Boolean)
            _IsBackStageViewOpen = value
            RaisePropertyChanged("IsBackStageViewOpen")
        End Set
    End Property

    ''' <summary>
    ''' The constructor sets this to 1 when there are recent files. Otherwise it stays 0.
    ''' </summary>
    Private _IndexPanelArchivoAbierto As Integer

    Public Property IndexPanelArchivoAbierto As Integer
        Get
            Return _IndexPanelArchivoAbierto
        End Get
        Set(value As Integer)
            _IndexPanelArchivoAbierto = value
            RaisePropertyChanged("IndexPanelArchivoAbierto")
        End Set
    End Property

    ''' <summary>
    ''' WithEvents lets the Handles clause on _Project_ProjectFilesChanged follow whichever project
    ''' is in this field, rebinding on every assignment.
    ''' </summary>
    Private WithEvents _Project As Proyecto

    Public Property Project As Proyecto
        Get
            Return Me._Project
        End Get
        Set(value As Proyecto)
            ' Switches only when CanCloseProject agrees. On refusal, App.Proyecto is set back to
            ' the project still shown so App and this view model agree. If App reports that,
            ' OnAppPropertyChanged finds equal references and does nothing.
            If CanCloseProject() Then
                ' The old project is kept so OnProjectChanged can unhook its events and clear its
                ' resources.
                Dim p = Me._Project
                Me._Project = value
                OnProjectChanged(p)
                IsBackStageViewOpen = False
            ElseIf App.Proyecto IsNot Project Then
                App.Proyecto = Project
            End If
            ' Runs whether or not the switch happened, so the grid and schema bindings always
            ' re-read.
            ProjectFilesChanged()
        End Set
    End Property

    Public ReadOnly Property EngineContext As EngineContext
        Get
            Return Project?.EngineContext
        End Get
    End Property

    Public Property CurrentEnvironment As EtlEnvironment
        Get
            Return Project?.EntornoActivo
        End Get
        Set(ByVal value As EtlEnvironment)
            ' With no project the assignment is ignored. EngineContext is re-announced too, so
            ' bindings re-read it after the environment changes.
            If Project IsNot Nothing Then
                Project.EntornoActivo = value
                RaisePropertyChanged("CurrentEnvironment")
                RaisePropertyChanged("EngineContext")
            End If
        End Set
    End Property

    Public Property MaxRows As Integer?
        Get
            ' The getter reads MaxRowsEfectivo while the setter writes MaxRows and saves the
            ' project. What is read back is whatever the project derives, not necessarily the
            ' value assigned.
            Return Project?.MaxRowsEfectivo
        End Get
        Set(ByVal value As Integer?)
            Project.MaxRows = value
            Project.TrySave
            RaisePropertyChanged("MaxRows")
        End Set
    End Property

    Public Property SelectedView As AvailableViews.AvailableView
        Get
            Return Configuration.SelectedView
        End Get
        Set(value As AvailableViews.AvailableView)
            ' IsNot compares references, so assigning the same view instance raises nothing. Each
            ' property derived from the view is re-announced, and NewTempFileCommand is
            ' re-evaluated because its CanExecute depends on the view.
            If SelectedView IsNot value Then
                Configuration.SelectedView = value
                RaisePropertyChanged("SelectedView")
                RaisePropertyChanged("AreCommonViewsVisible")
                RaisePropertyChanged("GridItems")
                RaisePropertyChanged("ControlType")
                RaisePropertyChanged("PreviewLocation")
                RaisePropertyChanged("CursorPosition")
                NewTempFileCommand.RaiseCanExecuteChanged()
            End If
        End Set
    End Property

    Public ReadOnly Property AreCommonViewsVisible As Boolean
        Get
            ' False only for the SQL editor and the project diagram.
            Return Not {AvailableViews.SQLEditor, AvailableViews.ProjectDiagram}.Contains(SelectedView)
        End Get
    End Property

    Public ReadOnly Property ControlType As ControlType
        Get
            ' Only the Sources view uses a tree. GridItems has no Sources case, so that view gets
            ' Nothing from it.
            If SelectedView = AvailableViews.Sources Then
                Return View.ControlType.TreeView
            Else
                Return View.ControlType.Grid
            End If
        End Get
    End Property

    Public ReadOnly Property GridItems As IEnumerable(Of Object)
        Get
            If Project Is Nothing Then Return Nothing
            ' Each view maps to one sequence. Views not listed, including Sources, fall to Case
            ' Else and get Nothing.
            Select Case SelectedView
                Case AvailableViews.Files
                    Return Project?.SydadexFiles
                Case AvailableViews.Jobs
                    ' Every file under the project folder, at any depth, that matches the SQL
                    ' extension pattern.
                    Return Project.Carpeta.GetFilesAllDirectories(FileExtensions.Sql.Pattern)
                Case AvailableViews.Tables
                    ' Tables and views are merged and then reduced to one entry per NameInvariant,
                    ' so a table and a view with the same invariant name appear once.
                    Return Project.Tablas.Cast(Of TableOrViewStatementInfo).Concat(Project.Vistas).Distinct(Function(p) p.NameInvariant)
                Case AvailableViews.Procedures
                    Return Project.Procedimientos.Cast(Of StatementInfo).Concat(Project.Funciones).Distinct(Function(p) p.NameInvariant)
                Case AvailableViews.Others
                    ' Databases, schemas and loads that have no parent, deduplicated by
                    ' NameInvariant.
                    Return Project.Databases.Cast(Of StatementInfo).Concat(Project.Esquemas).Concat(Project.Loads).Where(Function(ins) Not ins.HasParent).Distinct(Function(p) p.NameInvariant)
                Case Else 'ProjectDiagram y SQLEditor
                    Return Nothing
            End Select
        End Get
    End Property

    Public Property PreviewLocation As PreviewLocation
        Get
            Return Configuration.PreviewLocation
        End Get
        Set(ByVal value As PreviewLocation)
            ' The preview is refreshed before the change is announced. Choosing None clears
            ' PreviewFile, so switching back reloads the text.
            Configuration.PreviewLocation = value
            ChangePreviewInstruction()
            RaisePropertyChanged("PreviewLocation")
        End Set
    End Property

    Public ReadOnly Property PreviewTitle() As String
        Get
            ' Uses ExistsNow, while PreviewFileName uses Exists.
            If SelectedFile IsNot Nothing AndAlso SelectedFile.ExistsNow Then Return SelectedFile.Name
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property PreviewFileName As String
        Get
            ' PreviewTitle equals Name whenever it is set, so this yields a name only when
            ' PreviewTitle is Nothing but Exists is still True. That is the case ExistsNow reports
            ' the file as absent.
            If SelectedFile IsNot Nothing AndAlso SelectedFile.Exists AndAlso SelectedFile.Name <> PreviewTitle Then _
                Return SelectedFile.Name
            Return Nothing
        End Get
    End Property

    Private _SelectedFile As FileInfo

    Public Property SelectedFile As FileInfo
        Get
            Return _SelectedFile
        End Get
        Set(ByVal value As FileInfo)
            ' A file that differs from the current item's file drops the item so the two cannot
            ' disagree. When SelectedItem drives the change the files match and the item is kept.
            If Not FileInfoFromItem(_SelectedItem).IsSameFile(value) Then _SelectedItem = Nothing
            _SelectedFile = value
            ChangePreviewInstruction()
            RaisePropertyChanged("SelectedFile")
        End Set
    End Property

    ''' <summary>
    ''' Maps a grid row to its file. A SydadexFile gives its own FileInfo, a StatementInfo gives the
    ''' file that contains it, a FileInfo is returned as is, and any other object or Nothing gives
    ''' Nothing.
    ''' </summary>
    Public Shared Function FileInfoFromItem(item As Object) As FileInfo
        If TypeOf item Is SydadexFile Then Return DirectCast(item, SydadexFile).FileInfo
        If TypeOf item Is StatementInfo Then Return DirectCast(item, StatementInfo).SydadexFile.FileInfo
        If TypeOf item Is FileInfo Then Return DirectCast(item, FileInfo)
        Return Nothing
    End Function

    ''' <summary>
    ''' Only statements carry a location. ChangePreviewInstruction uses it to scroll the preview.
    ''' </summary>
    Public Shared Function LocationFromItem(item As Object) As Location
        If TypeOf item Is StatementInfo Then Return DirectCast(item, StatementInfo).Location
        Return Nothing
    End Function

    Private _SelectedItem As Object

    Public Property SelectedItem As Object
        Get
            Return _SelectedItem
        End Get
        Set(value As Object)
            ' The field is assigned before SelectedFile so that setter's same-file check keeps
            ' this item.
            _SelectedItem = value
            SelectedFile = FileInfoFromItem(value)
            RaisePropertyChanged("SelectedItem")
        End Set
    End Property

    Public ReadOnly Property Reports As IEnumerable(Of EtlReport)
        Get
            Return Project?.Reports
        End Get
    End Property

    Public ReadOnly Property Configuration As AppConfiguration
        Get
            Return Application.UserProperties.Configuration
        End Get
    End Property

    Public ReadOnly Property IsProceduresViewVisible As Boolean
        Get
            ' With no project each of these flags is True, so every view is offered.
            Return Me.Project Is Nothing OrElse Me.Project.IsProceduresViewVisible
        End Get
    End Property

    Public ReadOnly Property IsSourceViewVisible As Boolean
        Get
            Return Me.Project Is Nothing OrElse Me.Project.IsSourceViewVisible
        End Get
    End Property

    Public ReadOnly Property IsOthersViewVisible As Boolean
        Get
            Return Me.Project Is Nothing OrElse Me.Project.IsOthersViewVisible
        End Get
    End Property

    Public ReadOnly Property IsJobViewVisible As Boolean
        Get
            Return Me.Project Is Nothing OrElse Me.Project.IsJobViewVisible
        End Get
    End Property

    ''' <summary>
    ''' With no project the sequence is empty rather than Nothing. Otherwise a Schema built from the
    ''' project itself comes first, followed by the project's own schemas.
    ''' </summary>
    Public ReadOnly Iterator Property Schemas As IEnumerable(Of Schema)
        Get
            If Project Is Nothing Then Return
            Yield New Schema(Project)
            For Each item In Project.Schemas
                Yield item
            Next
        End Get
    End Property

    Private ReadOnly Property CodeView As CodeView
        Get
            Return MainWindow.CodeView
        End Get
    End Property

    Friend ReadOnly MainWindow As MainWindow

    Friend Shared ReadOnly EtlExtensions As IEnumerable(Of FileExtensions)

    ''' <summary>
    ''' Does nothing, and its CanExecute is always False.
    ''' </summary>
    Public Shared ReadOnly Property DisabledCommand As Comando = New Comando(Sub() Exit Sub, Function() False)

#Region "Commands"
    Public Property App As App

    ''' <summary>
    ''' The CanExecute lambdas are re-read only when RaiseCanExecuteChanged is called.
    ''' OnProjectChanged does this for most of the commands that depend on the project.
    ''' </summary>
    Public Property DeployProjectCommand As Comando = New Comando(
        Sub() Project.Deploy(Project.DefaultExecutionOptions), Function() Me.Project IsNot Nothing)

    Public Property NewTempFileCommand As Comando = New Comando(
        Sub() NuevoFicheroTemporal(), Function() Project IsNot Nothing AndAlso {AvailableViews.SQLEditor, AvailableViews.Jobs}.Contains(SelectedView))

    Public Property NewJobFileCommand As Comando = New Comando(
        Sub() NewJobFile(), Function() Project IsNot Nothing AndAlso {AvailableViews.SQLEditor, AvailableViews.Jobs}.Contains(SelectedView))

    Public Property ManageEnvironmentsCommand As Comando = New Comando(Sub() ManageEnvironments(), Function() Project IsNot Nothing)

    Public Property PropertiesCommand As Comando = New Comando(Sub() OpenProjectProperties(), Function() Project IsNot Nothing)

    Public Property ManageCustomReportsCommand As Comando = New Comando(
        Sub() If PanelReportsManagement.Show(Project) Then RaisePropertyChanged("Reports"),
        Function() Project IsNot Nothing)

    Public Property CloseProjectCommand As Comando = New Comando(Sub() Close(), Function() Project IsNot Nothing)

    ''' <summary>
    ''' Has no action. It exists for its CanExecute, which OnSelectedTabChanged re-evaluates.
    ''' </summary>
    Public Property EditorNotNothing As Comando = New Comando(Sub() Exit Sub, Function() TextEditorSeleccionado() IsNot Nothing)

    Public Property OpenFileCommand As Comando = New Comando(Sub(file As FileInfo) OpenFile(file), Function() Project IsNot Nothing)

    Public Property OpenFileDialogCommand As Comando = New Comando(
        Sub() OpenFileDialog(),
        Function() Project IsNot Nothing)

    ''' <summary>
    ''' Enabled while CodeView reports a modified file. OnTabSeleccionadoContentChanged re-evaluates
    ''' it.
    ''' </summary>
    Public Property GuardarTodoCommand As Comando = New Comando(Sub() GuardarTodo(), Function() AlgunFicheroModificado())

    Public Property CerrarFicheroCommand As Comando = New Comando(Sub() TabSeleccionado.Cerrar(), Function() TabSeleccionado IsNot Nothing)

    Public Property ChangeMaxRowsCommand As Comando = New Comando(
        Sub(number As Integer) MaxRows = number,
        Function() Project IsNot Nothing)
    ''' <summary>
    ''' The grid event commands have no CanExecute. A double click only sets a flag, and the
    ''' following left-button release does the opening.
    ''' </summary>
    Public Property OnTableViewRowDoubleClickCommand As Comando = New Comando(Sub(e) OnTableViewRowDoubleClick(e))
    Public Property OnTableViewMouseLeftButtonUpCommand As Comando = New Comando(Sub(e) OnTableViewMouseLeftButtonUp(e))
    Public Property OnTableViewShowGridMenuCommand As Comando = New Comando(Sub(e) OnTableViewShowGridMenu(e))
    Public Property OpenTaskScheduleCommand As Comando =
        New Comando(Sub() Process.Start("taskschd.msc"))

    Public Property ExportSourcesToCsvCommand As Comando = New Comando(
                Sub() ExportSourcesToCsv(), Function() Project IsNot Nothing)

    Public Property OpenReportCommand As Comando =
        New Comando(Sub(report As EtlReport) OpenReport(report),
                    Function(report As EtlReport) Project IsNot Nothing AndAlso report IsNot Nothing)

#End Region

#End Region

    Sub New(appInstance As App, mw As MainWindow)
        Me.App = appInstance
        MainWindow = mw
        ' Chooses the backstage panel index from whether recent files exist.
        If Application.UserProperties.RecentFiles.Count > 0 Then IndexPanelArchivoAbierto = 1
        ' Subscribes to App.Clon, not App, for property changes. The command line is handled last
        ' so these handlers are in place before any project opens.
        AddHandler Me.App.Clon.PropertyChanged, AddressOf OnAppPropertyChanged
        AddHandler mw.Activated, AddressOf OnWindowActivated
        AddHandler mw.SelectedTabChanged, AddressOf OnSelectedTabChanged
        HandleStartParameters()
    End Sub

    Private Sub HandleStartParameters()
        Dim args = System.Environment.GetCommandLineArgs()
        ' Only the last command-line argument is checked, with a case-sensitive suffix test. The
        ' project is opened from the file's directory, not the file. Failures are shown in a
        ' message box instead of escaping the constructor.
        If args.Last.EndsWith(".etlproj") Then
            Try
                Dim file = args.Last.ToFileInfo
                App.AbrirProyecto(file.Directory)
            Catch ex As Exception
                Box(String.Format(Literals.CouldNotOpenProjectColonParameterBetweenQuotes, args.Last), ex)
            End Try
        End If
    End Sub

    Private Sub OnAppPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        ' An empty property name is treated as a change to everything: Project is resynced from
        ' App.Proyecto and the progress properties are re-announced. Any other name is forwarded
        ' unchanged, so it only reaches bindings when it matches a property of this class.
        If e.PropertyName.IsNullOrEmpty Then
            If _Project IsNot App.Proyecto Then Project = App.Proyecto
            RaisePropertyChanged("ProcessName")
            RaisePropertyChanged("ProcessProgress")
            Exit Sub
        End If
        RaisePropertyChanged(e.PropertyName)
    End Sub

    ''' <summary>
    ''' Order matters here: unhook and clear the old project, announce the changes, correct the
    ''' view, re-evaluate the commands, then hook the new project and initialise it.
    ''' </summary>
    Private Sub OnProjectChanged(oldProject As Proyecto)
        If oldProject IsNot Nothing Then
            RemoveHandler oldProject.Entornos.EntornoActivoCambiado, AddressOf OnCurrentEnvironmentChanged
            RemoveHandler oldProject.InstructionsChanged, AddressOf OnInstructionsChanged
            RemoveHandler oldProject.ExternalyModified, AddressOf OnProjectExternalyModified
            oldProject.ClearResources()
        End If
        RaisePropertyChanged("Project")
        RaisePropertyChanged("CurrentEnvironment")
        RaisePropertyChanged("Title")
        RaisePropertyChanged("Reports")
        RaisePropertyChanged("MaxRows")
        RaiseVisibleViewsChanged()
        ' If the current view is hidden for the new project, it falls back to Tables.
        If Project IsNot Nothing AndAlso Not SelectedView.IsVisible(Project) Then SelectedView = AvailableViews.Tables
        OpenFileCommand.RaiseCanExecuteChanged()
        DeployProjectCommand.RaiseCanExecuteChanged()
        NewTempFileCommand.RaiseCanExecuteChanged()
        PropertiesCommand.RaiseCanExecuteChanged()
        ManageEnvironmentsCommand.RaiseCanExecuteChanged()
        CloseProjectCommand.RaiseCanExecuteChanged()
        ExportSourcesToCsvCommand.RaiseCanExecuteChanged()
        ChangeMaxRowsCommand.RaiseCanExecuteChanged()
        If Project IsNot Nothing Then
            AddHandler Project.Entornos.EntornoActivoCambiado, AddressOf OnCurrentEnvironmentChanged
            AddHandler Project.InstructionsChanged, AddressOf OnInstructionsChanged
            AddHandler Project.ExternalyModified, AddressOf OnProjectExternalyModified
            ' Takes the first environment marked IsDefault. With none, FirstOrDefault gives
            ' Nothing and the active environment becomes Nothing.
            CurrentEnvironment = Project.Entornos.FirstOrDefault(Function(e) e.IsDefault)
            ' Restoring backups opens editors through CodeView, so it waits until the window has
            ' loaded.
            OpenBackupFilesIfMainWindowIsLoaded()
            ' The table check runs on the thread pool and is not awaited, so the switch returns at
            ' once.
            System.Threading.Tasks.Task.Run(AddressOf Project.CheckTablesUsedByCatalogs)
        End If
    End Sub

    Private Sub OpenBackupFilesIfMainWindowIsLoaded()
        If MainWindow.IsLoaded Then
            OpenBackupFiles()
        Else
            AddHandler MainWindow.Loaded, AddressOf OpenBackUpFileWhenMainWindowLoaded
        End If
    End Sub

    Private Sub OpenBackUpFileWhenMainWindowLoaded(sender As Object, e As RoutedEventArgs)
        ' Removes itself so the restore happens once per deferral.
        RemoveHandler MainWindow.Loaded, AddressOf OpenBackUpFileWhenMainWindowLoaded
        OpenBackupFiles()
    End Sub

    Private Sub OnCurrentEnvironmentChanged(e As EntornoActivoCambiadoEventArgs)
        RaisePropertyChanged("CurrentEnvironment")
    End Sub

    Private Sub OnInstructionsChanged(sender As Proyecto, e As EventArgs)
        RaisePropertyChanged("GridItems")
    End Sub

    ''' <summary>
    ''' Set by the project's external-modification event. The warning is deferred until the window
    ''' is next activated and is shown once per time the flag is set.
    ''' </summary>
    Private IsProjectModifiedExternaly As Boolean

    Private Sub OnProjectExternalyModified(sender As Object, e As EventArgs)
        IsProjectModifiedExternaly = True
    End Sub

    Private Sub OnWindowActivated(sender As Object, e As EventArgs)
        If IsProjectModifiedExternaly Then
            IsProjectModifiedExternaly = False
            Box(Literals.TheProjectHasBeenModifiedByExternalApplicationAtThisTimeIsRecommendedCloseAndReopenProject)
        End If
    End Sub

    Private Sub OnSelectedTabChanged(newSelected As TabBase, oldSelected As TabBase)
        ' Moves the CursorMovido subscription from the old tab to the new one. The new editor
        ' comes from TextEditorSeleccionado, so it subscribes only while the SQL editor view is
        ' selected.
        If oldSelected IsNot Nothing AndAlso TypeOf oldSelected Is FileEditorBase Then _
            RemoveHandler DirectCast(oldSelected, FileEditorBase).CursorMovido, AddressOf OnTabSeleccionadoCursorMovido
        If newSelected IsNot Nothing AndAlso TextEditorSeleccionado() IsNot Nothing Then _
            AddHandler TextEditorSeleccionado().CursorMovido, AddressOf OnTabSeleccionadoCursorMovido
        ' Refreshes the cursor text at once, since the new tab may have a different position or no
        ' editor at all.
        OnTabSeleccionadoCursorMovido()
        RaisePropertyChanged("TabSeleccionado")
        RaisePropertyChanged("TabViewModel")
        RaisePropertyChanged("SqlViewModel")
        EditorNotNothing.RaiseCanExecuteChanged()
        CerrarFicheroCommand.RaiseCanExecuteChanged()
    End Sub

    Private Sub OnTabSeleccionadoCursorMovido()
        RaisePropertyChanged("CursorPosition")
    End Sub

    Private Sub OnTabSeleccionadoContentChanged(sender As Object, e As EventArgs)
        GuardarTodoCommand.RaiseCanExecuteChanged()
    End Sub

    Private PreviewFile As FileInfo

    ''' <summary>
    ''' The preview text is reloaded only when the file differs from the last one previewed and a
    ''' preview location is set. It is cleared when there is no file or the file is gone.
    ''' PreviewFile is recorded only while a preview location is set.
    ''' </summary>
    Private Sub ChangePreviewInstruction()
        If SelectedFile Is Nothing OrElse Not SelectedFile.Exists Then
            MainWindow.EditorPreview.Text = Nothing
            RaisePreviewFileChanged()
        ElseIf Not PreviewFile.IsSameFile(SelectedFile) And PreviewLocation <> Etl.PreviewLocation.None Then
            MainWindow.EditorPreview.Text = SelectedFile.ReadAllText
            MainWindow.EditorPreview.UpdateLayout()
            RaisePreviewFileChanged()
        End If
        ' The scroll runs even when the text was not reloaded, using the location of the selected
        ' statement.
        Dim position = LocationFromItem(SelectedItem)
        If position IsNot Nothing Then MainWindow.EditorPreview.GoToLine(position.LineNumber)
        PreviewFile = If(PreviewLocation = Etl.PreviewLocation.None, Nothing, SelectedFile)
    End Sub

    Private Sub RaisePreviewFileChanged()
        RaisePropertyChanged("PreviewFileName")
        RaisePropertyChanged("PreviewTitle")
    End Sub

    Private Sub RaiseVisibleViewsChanged()
        RaisePropertyChanged("IsProceduresViewVisible")
        RaisePropertyChanged("IsSourceViewVisible")
        RaisePropertyChanged("IsOthersViewVisible")
        RaisePropertyChanged("IsJobViewVisible")
    End Sub

    Private Sub ManageEnvironments()
        VentanaBase.MostrarVentana(New PanelAdministradorEntornos(Project))
    End Sub

    Private Sub OpenFile(file As FileInfo)
        If file IsNot Nothing Then AbrirFichero(file)
    End Sub

    Private Sub OpenFileDialog()
        ' Allows several files to be selected. Each is opened in turn, and each open switches to
        ' the SQL editor view.
        Dim dialog As New OpenFileDialogOptions With {.Extensions = EtlExtensions, .DefaultExtension = FileExtensions.Empty, .IsMultiselect = True}
        Dim fd = Wpf.OpenFileDialog.CreateNew(dialog)
        If fd.ShowDialog Then
            For Each selectedName In fd.FileNames.Select(Function(FileName) FileName)
                AbrirFichero(New FileInfo(selectedName))
            Next
        End If
    End Sub

    Friend Function AlgunFicheroModificado() As Boolean
        Return Me.CodeView.AlgunFicheroModificado
    End Function

    Friend Sub GuardarTodo()
        MainWindow.CodeView.GuardarTodo()
    End Sub

    Public Sub SelectSQLEditor()
        SelectedView = AvailableViews.SQLEditor
    End Sub

    Private Sub OpenBackupFiles()
        ' Collects hidden files under the project folder that match the backup pattern. Files
        ' whose name UnFormat gives an empty result for against the temporary template come first,
        ' then shorter names, then names in alphabetical order.
        Dim backups = Project.Carpeta.GetFilesAllDirectories(FileViewModel.BackupFileExtension.Pattern).
            Where(Function(file) file.Hidden).
            OrderByDescending(Function(file) file.Name.UnFormat(Literals.TemporaryParameter, True).IsNullOrEmpty).
                             ThenBy(Function(file) file.Name.Length).
                             ThenBy(Function(file) file.Name).ToList
        If Not backups.IsNullOrEmpty Then
            For Each file In backups
                AbrirFichero(file)
            Next
            ' Lists only backups whose original (the same name without the backup extension) still
            ' exists, shown as paths relative to the project folder. Backups with no original are
            ' opened but not listed.
            Dim names = From f In backups
                        Let actual = f.Directory.Combine(f.NameWithoutExtension)
                        Where actual.Exists
                        Select Project.Carpeta.RelativePath(actual)
            ' The Integer count is converted to Boolean, so any non-zero count shows the message.
            ' The lazy query runs again inside String.Join.
            If names.Count Then
                Box(String.Format(Literals.TheFollowingFilesHaveBeenRestoredColonParameter, String.Join(vbCrLf, names)))
            End If
        End If
    End Sub

    ''' <summary>
    ''' This overload does no SePuedeAbrirFichero check, so Nothing reaches CodeView.
    ''' NuevoFicheroTemporal relies on that.
    ''' </summary>
    Friend Sub AbrirFichero(fi As FileInfo)
        SelectSQLEditor()
        CodeView.AbrirFichero(fi)
    End Sub

    Friend Sub AbrirFichero(fi As FileInfo, numLinea As Integer?)
        ' Unlike the other overloads, opening is refused when the check fails, and the view is
        ' then left unchanged.
        If SePuedeAbrirFichero(fi) Then
            SelectSQLEditor()
            CodeView.AbrirFichero(fi, numLinea)
        End If
    End Sub

    Friend Sub AbrirFichero(sydadexFile As SydadexFile, numLinea As Integer?)
        SelectSQLEditor()
        CodeView.AbrirFichero(sydadexFile, numLinea)
    End Sub

    Private Function SePuedeAbrirFichero(fi As FileInfo) As Boolean
        ' Nothing is rejected silently, while a missing file gets a message.
        If fi Is Nothing Then Return False

        If Not fi.ExistsNow Then
            Box(Literals.TheFileNoLongerExists)
            Return False
        End If

        Dim extension = fi.Extension.ToUpperInvariant()
        Dim extensiones = {".sql", ".mail", ".action", ".db", ".txt", ".ps1", ".cs", ".csv", ".md", ".ycmd", ".markdown", ".pdf"}.ToList
        ' The decision reads the whole file and counts its non-normal characters. A count under 30
        ' is accepted whatever the extension; anything else is refused with a message.
        If fi.ReadAllText.NotNormalCharsCount < 30 Then Return True

        Box(Literals.ThisFileTypeCannotBeEditedWithTelviZo)
        Return False
    End Function

    Friend Sub NuevoFicheroTemporal()
        AbrirFichero(Nothing)
    End Sub

    Friend Sub NewJobFile()
        Dim t = PanelNewJob.SelectJobType()
        ' The job-type selection gives Nothing when no type is chosen, and nothing is created.
        If ReferenceEquals(t, Nothing) Then Exit Sub
        Me.CodeView.NewJob(t)
    End Sub

    Friend Function CanCloseProject() As Boolean
        ' User properties are saved whenever a close is considered, even if it is then refused.
        ' With no project the answer is True.
        Application.UserProperties.Save()
        If Project IsNot Nothing Then
            ' During a crash, every file view model saves a backup without asking and the close is
            ' always allowed.
            If SydadexApplication.Current.IsCrashing Then
                Dim hayCopia = False
                For Each vm In Me.CodeView.ViewModels(Of FileViewModel)()
                    vm.SaveBackup()
                    hayCopia = True
                Next
                If hayCopia Then Box(Literals.ATemporaryCopyOfTheModifiedFilesHasBeenSavedCanRecoverFilesNextTimeOpenThisProject)
            Else
                ' Otherwise any editor that refuses to close vetoes the switch. Untitled editors
                ' (no FileInfo) then save any pending backup.
                If Me.CodeView.EditoresAbiertos().Any(Function(fe) Not fe.SePuedeCerrar()) Then Return False
                For Each vm In Me.CodeView.ViewModels(Of FileViewModel)()
                    If vm.FileInfo Is Nothing Then vm.SaveBackupIfPending()
                Next
            End If
        End If
        Return True
    End Function

    Private Sub OpenProjectProperties()
        ' Only when the panel returns True are the files, engine context, row limit and view
        ' visibility refreshed. The current view falls back to Tables if it is now hidden.
        If PanelProyecto.Mostrar(Project) Then
            Project.RaiseProjectFilesChanged()
            RaisePropertyChanged("EngineContext")
            RaisePropertyChanged("MaxRows")
            RaiseVisibleViewsChanged()
            If Not SelectedView.IsVisible(Project) Then SelectedView = AvailableViews.Tables
        End If
    End Sub

    Private Sub ExportSourcesToCsv()
        Dim options As New SaveFileDialogOptions With {
            .DefaultExtension = FileExtensions.Csv,
            .Extensions = {FileExtensions.Csv},
            .DefaultFileName = Literals.Sources
        }
        Dim file = SaveFileDialog.SelectFile(options)
        If file IsNot Nothing Then
            Dim texto As New StringBuilder()
            ' Semicolon-separated, with one line per pair of source and referencing file. Sources
            ' are in sort order, and a source with no referencing file produces no line. The file
            ' is opened once written.
            texto.AppendLine("SourceTableName;FileName")
            For Each source In Project.Origenes.OrderBy(Function(s) s)
                For Each fileWithReference In Project.GetFilesWithReferenceTo(source)
                    texto.AppendLine($"{source};{fileWithReference}")
                Next
            Next
            file.WriteText(texto.ToString)
            file.Start()
        End If
    End Sub

    Private Sub OpenReport(report As EtlReport)
        If report Is Nothing Then Exit Sub
        ' The null-conditional gives a nullable Boolean, and Nothing counts as False here. The
        ' report opens only when the active-environment check passes.
        If Project?.CheckAndNotifyActiveEnvironment() Then PanelReport.Show(report, Project.DefaultExecutionOptions())
    End Sub

    Private Sub Close()
        ' The view model's Project follows through OnAppPropertyChanged when App reports the
        ' change, and CanCloseProject can still refuse there.
        App.Proyecto = Nothing
    End Sub

    Private Sub _Project_ProjectFilesChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Project.ProjectFilesChanged
        ' Invoke runs the refresh on the window's thread and blocks the raising thread until it
        ' finishes, so the notifications reach the bindings on the thread that owns them.
        MainWindow.Dispatcher.Invoke(AddressOf ProjectFilesChanged)
    End Sub

    Public Sub ProjectFilesChanged()
        RaisePropertyChanged("GridItems")
        RaisePropertyChanged("Schemas")
    End Sub

#Region "Datagrid events"

    ''' <summary>
    ''' Set by the row double click and cleared by every left-button release, so a plain click after
    ''' a double click opens nothing.
    ''' </summary>
    Private IsRowDoubleClick As Boolean

    Private Sub OnTableViewRowDoubleClick(e As RowDoubleClickEventArgs)
        IsRowDoubleClick = True
    End Sub

    Private Sub OnTableViewMouseLeftButtonUp(e As MouseButtonEventArgs)
        If Me.IsRowDoubleClick Then
            Dim tableView = CType(e.Source, TableView)
            ' Statements open themselves. A SydadexFile uses the overload with no line, and a
            ' FileInfo uses the overload that does no open check.
            If TypeOf tableView.Grid.SelectedItem Is StatementInfo Then
                CType(tableView.Grid.SelectedItem, StatementInfo).OpenInEditor()

            ElseIf TypeOf tableView.Grid.SelectedItem Is SydadexFile Then
                AbrirFichero(TryCast(tableView.Grid.SelectedItem, SydadexFile), Nothing)

            ElseIf TypeOf tableView.Grid.SelectedItem Is FileInfo Then
                AbrirFichero(TryCast(tableView.Grid.SelectedItem, FileInfo))

            End If
        End If
        Me.IsRowDoubleClick = False
    End Sub

    Private Sub OnTableViewShowGridMenu(e As GridMenuEventArgs)
        ' Mostrar solo en el menu de fila
        If e.MenuType = GridMenuType.RowCell Then
            ' Recuperar instrucción de negocio del menú
            Dim gridCellMenuInfo = TryCast(e.MenuInfo, GridCellMenuInfo)
            ' The row object decides which commands are offered. Types other than the three below
            ' leave commands as Nothing and add nothing.
            Dim element = gridCellMenuInfo.Row.Row
            Dim commands As IEnumerable(Of Comando) = Nothing
            If TypeOf element Is StatementInfo Then
                commands = DirectCast(element, StatementInfo).Comandos
            ElseIf TypeOf element Is SydadexFile Then

                commands = DirectCast(element, SydadexFile).Commands(Me.CodeView, Project)
            ElseIf TypeOf element Is FileInfo Then

                commands = DirectCast(element, FileInfo).Commands(Me.CodeView, Project)
            End If


            If Not commands.IsNullOrEmpty Then
                ' The converted bar items are added after the entries already in the menu.
                Dim commandsList = CreateBarItems((commands)).ToList
                For Each commando As BarItem In commandsList
                    gridCellMenuInfo.Menu.Items.Add(commando)
                Next
            End If
        End If
    End Sub
#End Region

End Class

End Namespace
