' Lets the user edit a project's settings in a dialog that works on its own copies of the
' project's data sources, catalog locations and ETL options. The project is changed only when
' GuardarCambios succeeds. Mostrar opens the window and saves the project to disk only when the
' window reports acceptance. Opening the Catalogs view starts a one-time background read of every
' catalog location. On save, the ETL options are validated first, then the base save runs, and
' only then are options, sources and catalogs written back to the project.
Imports System.Windows
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel

Namespace View
Public Class PanelProyecto
    Inherits Paneles.PanelBase

    Private ReadOnly Proyecto As Proyecto

    Public ReadOnly Property FilesDirectory As IO.DirectoryInfo
        Get
            Return Proyecto.Carpeta
        End Get
    End Property

    Private _SelectedView As VistasPanelProyecto
    Public Property SelectedView As VistasPanelProyecto
        Get
            Return _SelectedView
        End Get
        Set(value As VistasPanelProyecto)
            _SelectedView = value
            If value = VistasPanelProyecto.Catalogs Then
                LoadCatalogs()
            End If
        End Set
    End Property

    <ModelProperty>
    Public Property MaxRows As Integer

    <ModelProperty>
    Public Property AllowSaveWithErrors As Boolean

    <ModelProperty>
    Public Property JobsFolderPath As String

    <ModelProperty>
    Public Property StrategiesFileName As String

    Public Property StrategiesFile As IO.FileInfo

    <ModelProperty>
    Public Property IsProceduresViewVisible As Boolean

    <ModelProperty>
    Public Property IsSourceViewVisible As Boolean

    <ModelProperty>
    Public Property IsOthersViewVisible As Boolean

    <ModelProperty>
    Public Property IsJobViewVisible As Boolean

    Public Property DataSources As ObjectModel.ObservableCollection(Of IDataSource)

    Public Property CatalogsLocations As ObjectModel.ObservableCollection(Of ProjectCatalogViewModel)

    Private _EtlOptions As IEtlOptions
    Public ReadOnly Property EtlOptions As IEtlOptions
        Get
            Return _EtlOptions
        End Get
    End Property

    Private _InheritedEngineContext As EngineContext
    Public ReadOnly Property InheritedEngineContext As EngineContext
        Get
            Return _InheritedEngineContext
        End Get
    End Property

    Public Sub New(pro As Proyecto)
        MyBase.New(ValmeZo.Language.Literals.ProjectProperties)
        Proyecto = pro
        InitializeComponent()
        ' The engine context comes from the parent of the project folder, so Carpeta must have a
        ' parent directory when the panel is built.
        _InheritedEngineContext = Proyecto.Carpeta.Parent.EngineContext(Nothing)
        DataSources = New ObjectModel.ObservableCollection(Of IDataSource)(pro.DataSources.EmptyIfNull.SydadexClone)
        CatalogsLocations = New ObjectModel.ObservableCollection(Of ProjectCatalogViewModel)(pro.CatalogsLocations.EmptyIfNull.Select(Function(location) New ProjectCatalogViewModel(location)))
        ' Falls back to a new EtlOptions so EtlOptions is never Nothing, which GuardarCambios
        ' needs for its CheckFields call.
        _EtlOptions = If(pro.EtlOptions Is Nothing, New EtlOptions, pro.EtlOptions.SydadexClone)
        StrategiesFile = pro.StrategiesFile
        ' Opens at the minimum size, and the height cannot be resized afterwards.
        StartSize = New Size(MinWidth, MinHeight)
        IsHeightSizable = False
        EstablecerViewModel(pro, False)
    End Sub

    ''' <summary>
    ''' The command is enabled only while StrategiesFile is set, because ViewStrategiesFile reads
    ''' StrategiesFile.Name and its text without checking for Nothing.
    ''' </summary>
    Private ReadOnly _ViewStrategiesFileCommand As New Comando(Sub() ViewStrategiesFile(), Function() StrategiesFile IsNot Nothing)
    Public ReadOnly Property ViewStrategiesFileCommand As DorsaVel.Comando
        Get
            Return _ViewStrategiesFileCommand
        End Get
    End Property

    Private ReadOnly _SelectStrategiesFileCommand As New Comando(Sub() SelectStrategiesFile())
    Public ReadOnly Property SelectStrategiesFileCommand As DorsaVel.Comando
        Get
            Return _SelectStrategiesFileCommand
        End Get
    End Property

    Private Sub SelectStrategiesFile()
        ' The dialog starts in the current strategies file's folder when one is set, and otherwise
        ' in the project folder.
        Dim file = DorsaVel.OpenFileDialog.SelectFile(New DorsaVel.OpenFileDialogOptions With {
            .DefaultFileName = StrategiesFile?.Name,
            .CheckFileExists = True,
            .Extensions = New FileExtensions(0) {},
            .InitialDirectory = ValmeZo.ExtensionesDeEnumerable.FirstNotNull(New IO.DirectoryInfo() {StrategiesFile?.Directory, Proyecto.Carpeta})
        })
        If file IsNot Nothing Then
            StrategiesFile = file

            ' The FileInfo is kept for viewing, while the model property holds the path relative
            ' to the project folder.
            StrategiesFileName = Proyecto.Carpeta.RelativePath(StrategiesFile)
        End If
    End Sub

    Private Sub ViewStrategiesFile()
        Dim options As New Wpf.Paneles.PanelSydadexSqlOptions With {
            .Title = StrategiesFile.Name,
            .IsReadOnly = True,
            .Size = New Size(800, 600)
        }
        ' Shows the file's text in an 800x600 read-only SQL dialog.
        Wpf.Paneles.PanelSql.ShowDialog(StrategiesFile.ReadAllText, options)
    End Sub

    Public Shared Function Mostrar(Proyecto As Proyecto) As Boolean
        If Wpf.Paneles.VentanaBase.MostrarVentana(New PanelProyecto(Proyecto)) Then
            ' Runs only after the window is accepted; the method returns whether the user
            ' accepted.
            Proyecto.TrySave
            Return True
        End If
        Return False
    End Function

    Private AreCatalogsLoaded As Boolean = False
    Private Sub LoadCatalogs()
        ' The flag is set before the empty check, so a panel tries to load catalogs only once,
        ' even if locations are added later.
        If AreCatalogsLoaded Then Exit Sub
        AreCatalogsLoaded = True
        If CatalogsLocations.IsNullOrEmpty Then Exit Sub
        ' Each location is read in parallel on the thread pool and nothing waits for the task.
        ' Some view models can therefore still be unread when GuardarCambios runs.
        Task.Run(
            Sub()
                Parallel.ForEach(CatalogsLocations, Sub(catVM) catVM.ReadCatalog)
            End Sub)
    End Sub

    Public Overrides Function GuardarCambios() As Boolean
        Dim canSave = EtlOptions.CheckFields
        ' A failed option check shows its result and stops before the base save, so the project is
        ' left unchanged.
        If canSave.ResultType <> ExecutionResultType.Correct Then
            UserInteraction.Box(canSave)
            Return False
        End If

        If MyBase.GuardarCambios() Then
            Try
                Proyecto.EtlOptions = EtlOptions
                Proyecto.DataSources = DataSources.NullIfEmpty

                ' An empty list becomes Nothing. The serialized comparison skips all catalog work
                ' when the locations are unchanged, even if their catalogs were read.
                Dim cats = CatalogsLocations.Select(Function(vm) vm.Location).ToList.NullIfEmpty
                If Proyecto.CatalogsLocations.SydadexSerialize <> cats.SydadexSerialize Then
                    ' Loaded catalogs are handed to the project only when every location has
                    ' finished reading, with null catalogs skipped. Otherwise only the locations
                    ' are stored and the project's cached catalogs are discarded.
                    If CatalogsLocations.All(Function(vm) vm.IsReaded) Then
                        Proyecto.SetCatalogs(cats, CatalogsLocations.Select(Function(vm) vm.Catalog).SkipNulls.ToList)
                    Else
                        Proyecto.CatalogsLocations = cats
                        Proyecto.ForgetCatalogs()
                    End If
                End If
            Catch ex As Exception
                UserInteraction.Box(ex)
            End Try
            Return True
        End If
        Return False
    End Function

    Friend WithEvents RibbonTabInicio As DevExpress.Xpf.Ribbon.RibbonPage

End Class
End Namespace
