Imports System.Collections.ObjectModel
Imports System.IO
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
Imports DorsaVel
Imports DorsaVel.Paneles

Namespace View
''' <summary>
''' Properties of an export job: name, description, output folder, the catalogs its queries come
''' from and the connection they run on, and the queries themselves (added from a catalog).
''' </summary>
Partial Public Class PanelExportJob
    Inherits PanelBase

    ''' <summary>
    ''' The edited action; the constructor reads its Source into the panel's properties, and
    ''' GuardarCambios writes them back into that same Source.
    ''' </summary>
    Private ReadOnly Job As ExportJobAction

    Public Sub New(job As ExportJobAction)
        MyBase.New(Literals.Properties)
        InitializeComponent()
        Me.Job = job
        ' A job without a Source gets a new empty ExportSource here. The constructor and
        ' GuardarCambios can then read Source without a null check. The job keeps this Source even
        ' when the panel is cancelled.
        If job.Source Is Nothing Then job.Source = New ExportSource
        Connection = job.Source.Connection
        ' The catalogs and queries are copied into observable collections, so the add and remove
        ' commands change only these copies. A Nothing list gives an empty collection.
        Catalogs = New ObservableCollection(Of FileInfo)(job.Source.Catalogs.EmptyIfNull)
        Queries = New ObservableCollection(Of IExportQueryBase)(job.Source.Items.EmptyIfNull)
        StartSize = New System.Windows.Size(550, 500)
        ' Name, Description and OutputDirectory are the properties marked ModelProperty.
        ' SelectOutputDirectory casts the DataContext set up here to Clon.
        EstablecerViewModel(job, False)
    End Sub

    ''' <summary>
    ''' True when the job was accepted (its properties, catalogs and queries are then saved in it).
    ''' </summary>
    Public Shared Function Show(job As ExportJobAction) As Boolean
        Return New PanelExportJob(job).ShowDialog
    End Function

    <ModelProperty> Public Property Name As String
    <ModelProperty> Public Property Description As String
    <ModelProperty> Public Property OutputDirectory As DirectoryInfo

    Public Property Connection As IDataSource
    Public ReadOnly Property Catalogs As ObservableCollection(Of FileInfo)
    Public ReadOnly Property Queries As ObservableCollection(Of IExportQueryBase)
    Private _SelectedCatalog As FileInfo
    Public Property SelectedCatalog As FileInfo
        Get
            Return _SelectedCatalog
        End Get
        Set(value As FileInfo)
            ' Both commands whose CanExecute tests SelectedCatalog are told to re-query, so their
            ' buttons enable as soon as a catalog is selected and disable when the selection is
            ' cleared.
            _SelectedCatalog = value
            RemoveCatalogCommand.RaiseCanExecuteChanged()
            AddQueryCommand.RaiseCanExecuteChanged()
        End Set
    End Property

    Private _SelectedQuery As IExportQueryBase
    Public Property SelectedQuery As IExportQueryBase
        Get
            Return _SelectedQuery
        End Get
        Set(value As IExportQueryBase)
            _SelectedQuery = value
            RemoveQueryCommand.RaiseCanExecuteChanged()
        End Set
    End Property

    Public ReadOnly Property SelectOutputDirectoryCommand As New Comando(AddressOf SelectOutputDirectory)
    Public ReadOnly Property AddCatalogCommand As New Comando(AddressOf AddCatalog)
    ''' <summary>
    ''' Removing a catalog leaves the queries already taken from it in Queries; they keep their
    ''' CatalogGuid.
    ''' </summary>
    Public ReadOnly Property RemoveCatalogCommand As New Comando(Sub() Catalogs.Remove(SelectedCatalog), Function() SelectedCatalog IsNot Nothing)
    Public ReadOnly Property AddQueryCommand As New Comando(AddressOf AddQuery, Function() SelectedCatalog IsNot Nothing)
    Public ReadOnly Property RemoveQueryCommand As New Comando(Sub() Queries.Remove(SelectedQuery), Function() SelectedQuery IsNot Nothing)

    Private Sub SelectOutputDirectory()
        Dim d = Wpf.SelectFolderDialog.SelectFolder(New SelectFolderDialogOptions With {.InitialDirectory = OutputDirectory})
        If d IsNot Nothing Then
            OutputDirectory = d
            ' OutputDirectory is an auto-property that raises no change notification, so the
            ' DataContext is asked to refresh its bindings. A cancelled dialog gives Nothing and
            ' changes nothing.
            DirectCast(DataContext, Clon).NotifySomePropertiesMightHaveChanged()
        End If
    End Sub

    Private Sub AddCatalog()
        Dim f = Wpf.OpenFileDialog.SelectFile(New OpenFileDialogOptions With {.Extensions = {FileExtensions.metadata}})
        ' A file already in the list, compared with IsSameFile, is not added a second time.
        If f IsNot Nothing AndAlso Not Catalogs.Any(Function(c) c.IsSameFile(f)) Then Catalogs.Add(f)
    End Sub

    ''' <summary>
    ''' A new query of the selected catalog, designed in the query panel and named by it.
    ''' </summary>
    Private Sub AddQuery()
        Dim def As New CatalogDefinition(New Uri(SelectedCatalog.FullName))
        ' The catalog file is read and deserialized again on each call, so a query is always
        ' designed against the file's current content.
        Dim cat = SelectedCatalog.ReadAllText.CronoDeserialize(Of Common.ICommonCatalog)
        Dim opt As New Reports.PanelQueryPropertiesOptions(New Query(cat), cat, def.Location) With {.CatalogGuid = cat.Guid}
        Dim p As New Reports.PanelQueryProperties(opt)
        If p.ShowDialog Then
            ' A cancelled query panel adds nothing. An accepted one adds a query named after
            ' p.Query and tagged with the catalog's Guid.
            Queries.Add(New ExportQuery With {.Name = p.Query.Name, .Query = p.Query, .CatalogGuid = cat.Guid})
        End If
    End Sub

    Public Overrides Function GuardarCambios() As Boolean
        ' When the base save fails, nothing is written into Job.Source. The connection, catalogs
        ' and queries then stay as they were.
        If Not MyBase.GuardarCambios() Then Return False
        Job.Source.Connection = Connection
        Job.Source.Catalogs = Catalogs.ToList
        Job.Source.Items = Queries.ToList
        Job.Source.Forget()
        Return True
    End Function

End Class
End Namespace
