' Editor for a data source that refers to a saved connection by name. It also manages the list of
' saved connections. The list starts from Config.Common.Connections. Each add, edit or confirmed
' delete changes the list and immediately writes it back through SaveConnections. Additions and
' edits go through PanelDataSource.Select, limited to AvailableDatasourceTypes and flagged as
' named.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Crono.Sql
Imports ValmeZo
Imports DorsaVel.Paneles

Namespace Controls
Partial Public Class NamedDatasourceControl
    Inherits DataSourceBaseControl

#Region " Propiedades "
    ''' <summary>
    ''' Registered without default metadata, so it is Nothing until set, and it is handed unchanged
    ''' to the selection panel.
    ''' </summary>
    Public Shared ReadOnly AvailableDatasourceTypesProperty As DependencyProperty = DependencyProperty.Register("AvailableDatasourceTypes", GetType(IEnumerable(Of Type)), GetType(NamedDatasourceControl))
    Public Property AvailableDatasourceTypes As IEnumerable(Of Type)
        Get
            Return GetValue(AvailableDatasourceTypesProperty)
        End Get
        Set(value As IEnumerable(Of Type))
            SetValue(AvailableDatasourceTypesProperty, value)
        End Set
    End Property

    <ModelProperty>
    Public Property DatasourceName As String

    Public Property DataSourceSeleccionado As IDataSource

    Public ReadOnly Property DataSources As ObservableCollection(Of IDataSource)
#End Region
#Region " Contructor "
    Public Sub New()
        ModificarDataSourceCommand = New Comando(Sub(ds As IDataSource) ModificarDataSource(ds), Function(ds) ds IsNot Nothing)
        EliminarDataSourceCommand = New Comando(Sub(ds As IDataSource) EliminarDataSource(ds), Function(ds) ds IsNot Nothing)
        NuevoDataSourceCommand = New Comando(Sub() NuevoDataSource())
        DataSource = New DatasourceNamed
        ' A new ObservableCollection is filled from the configured connections, so list changes
        ' reach the configuration only when SaveConnections runs.
        _DataSources = New ObservableCollection(Of IDataSource)(Config.Common.Connections.EmptyIfNull)
        InitializeComponent()
    End Sub
#End Region
#Region " Overrides "
    Public Property ModificarDataSourceCommand As Comando
    Public Property EliminarDataSourceCommand As Comando
    Public Sub ModificarDataSource(ds As IDataSource)
        Dim newDs = PanelDataSource.Select(New PanelDataSourceOptions With {.DefaultValue = ds, .AvailableDataSourceTypes = AvailableDatasourceTypes, .IsNamedDataSource = True})
        ' The panel opens with ds as its default value. The list changes only when the panel
        ' returns a different instance. In that case the new source takes the old one's index, so
        ' a source at position 2 stays at position 2, and the list is saved.
        If newDs IsNot ds Then
            Dim index = DataSources.IndexOf(ds)
            DataSources.Remove(ds)
            DataSources.Insert(index, newDs)
            SaveConnections()
        End If
    End Sub

    Public Sub EliminarDataSource(ds As IDataSource)
        ' Nothing is removed or saved unless the user confirms the question naming this
        ' connection.
        If UserInteraction.Question(String.Format(ValmeZo.Language.Literals.AskWantDeleteConnectionParameterBetweenQuotes, ds.Name)) Then
            DataSources.Remove(ds)
            SaveConnections()
        End If
    End Sub

    Protected Overrides Function CopiaDataSource() As IDataSource
        ' Only the name goes into the copy used for the connection test.
        Return New DatasourceNamed With {.DatasourceName = DatasourceName}
    End Function
#End Region
#Region " Métodos "
    Public Property NuevoDataSourceCommand As Comando
    Public Sub NuevoDataSource()
        Dim newDs = PanelDataSource.Select(New PanelDataSourceOptions With {.AvailableDataSourceTypes = AvailableDatasourceTypes, .IsNamedDataSource = True})
        ' A Nothing result adds and saves nothing; any other result is appended at the end.
        If newDs IsNot Nothing Then
            DataSources.Add(newDs)
            SaveConnections()
        End If
    End Sub

    Private Sub OnItemDoubleClick(sender As ListViewItem, e As MouseEventArgs)
        ' The double-clicked item's DataContext is taken as the data source to edit.
        ModificarDataSource(sender.DataContext)
    End Sub

    Private Sub SaveConnections()
        ' Assigns this control's collection as the configured connections before saving, so the
        ' saved order matches the list shown.
        Config.Common.Connections = DataSources
        Config.Common.Save()
    End Sub
#End Region
End Class
End Namespace
