' Shows the parts of a single SQL SELECT as diagrams in a templated WPF control. When either the
' CronoSql text or the Catalog changes, the text is parsed through the catalog into a list of
' atomic diagrams, which is published in AtomicDiagrams. The selection is then restored by table
' name or falls back to the first diagram. Joins are read from the DiagramView found in the
' template under the name "Diagram".
Imports System.Windows
Imports System.Windows.Controls
Imports ValmeZo
Imports Crono.Sql

Namespace Controls
Public Class CronoSqlDiagram
    Inherits Control

    ''' <summary>
    ''' Registers the four dependency properties; only CronoSql and Catalog have change callbacks.
    ''' The default template comes from the CronoSqlDiagram entry in the DiagramViewTemplate
    ''' resource dictionary.
    ''' </summary>
    Shared Sub New()
        CronoSqlProperty =
        DependencyProperty.Register("CronoSql", GetType(String), GetType(CronoSqlDiagram), New FrameworkPropertyMetadata(AddressOf OnCronoSqlChanged))
        CatalogProperty =
        DependencyProperty.Register("Catalog", GetType(ICommonCatalog), GetType(CronoSqlDiagram), New FrameworkPropertyMetadata(AddressOf OnCatalogChanged))
        AtomicDiagramsProperty =
            DependencyProperty.Register("AtomicDiagrams", GetType(List(Of IDiagram)), GetType(CronoSqlDiagram))
        SelectedDiagramProperty =
         DependencyProperty.Register("SelectedDiagram", GetType(IDiagram), GetType(CronoSqlDiagram))

        Dim rs As New ResourceDictionary() With {.Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/DiagramViewTemplate.xaml")}
        Control.TemplateProperty.OverrideMetadata(GetType(CronoSqlDiagram), New FrameworkPropertyMetadata(rs(GetType(CronoSqlDiagram))))
    End Sub

    Public Shared ReadOnly CronoSqlProperty As DependencyProperty

    Public Property CronoSql As String
        Get
            Return GetValue(CronoSqlProperty)
        End Get
        Set(value As String)
            SetValue(CronoSqlProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The query text and the catalog are both needed to parse, so a change to either one rebuilds
    ''' the list.
    ''' </summary>
    Private Shared Sub OnCronoSqlChanged(ByVal cSqlDiagram As CronoSqlDiagram, e As DependencyPropertyChangedEventArgs)
        cSqlDiagram.RefreshAtomicQueries()
    End Sub

    Public Shared ReadOnly CatalogProperty As DependencyProperty

    Public Property Catalog As ICommonCatalog
        Get
            Return GetValue(CatalogProperty)
        End Get
        Set(value As ICommonCatalog)
            SetValue(CatalogProperty, value)
        End Set
    End Property
    Private Shared Sub OnCatalogChanged(ByVal cSqlDiagram As CronoSqlDiagram, e As DependencyPropertyChangedEventArgs)
        cSqlDiagram.RefreshAtomicQueries()
    End Sub

    ''' <summary>
    ''' The selected table name is captured before the list is replaced and the selection is cleared
    ''' first, so the selection never points into a list that is being replaced.
    ''' </summary>
    Private Sub RefreshAtomicQueries()
        Dim tableName As String = SelectedDiagram?.Table.TableName
        SelectedDiagram = Nothing
        ' With no catalog or empty SQL there is nothing to parse, and the list becomes empty
        ' instead of keeping stale diagrams.
        If Not Catalog Is Nothing AndAlso Not CronoSql.IsNullOrEmpty Then
            Dim clean = Function()
                            Return Catalog.ParseSingleSelect(CronoSql).AtomicDiagrams.OfType(Of IDiagram).ToList
                        End Function
            ' The parse and diagram extraction run inside the lambda passed to [Try], together
            ' with an empty list as its second argument.
            AtomicDiagrams = [Try](clean, New List(Of IDiagram))
        Else
            AtomicDiagrams = New List(Of IDiagram)
        End If
        If Not tableName.IsNullOrEmpty Then
            ' The table name is matched with EsIgualA. For example, if Orders was selected and the
            ' new query still has Customers and Orders, Orders is selected again; if Orders is
            ' gone, the fallback below picks Customers.
            SelectedDiagram = AtomicDiagrams.FirstOrDefault(Function(diagram) diagram.Table.TableName.EsIgualA(tableName))
        End If
        ' An empty list leaves SelectedDiagram as Nothing.
        If SelectedDiagram Is Nothing Then SelectedDiagram = AtomicDiagrams.FirstOrDefault
    End Sub


    Public Shared ReadOnly AtomicDiagramsProperty As DependencyProperty

    Public Property AtomicDiagrams As List(Of IDiagram)
        Get
            Return GetValue(AtomicDiagramsProperty)
        End Get
        Set(value As List(Of IDiagram))
            SetValue(AtomicDiagramsProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SelectedDiagramProperty As DependencyProperty

    Public Property SelectedDiagram As IDiagram
        Get
            Return GetValue(SelectedDiagramProperty)
        End Get
        Set(value As IDiagram)
            SetValue(SelectedDiagramProperty, value)
        End Set
    End Property

    Private _Diagram As DiagramView

    ''' <summary>
    ''' This reads from the template part, so it is Nothing until OnApplyTemplate has found the
    ''' "Diagram" element.
    ''' </summary>
    Public ReadOnly Property Joins As IEnumerable(Of JoinBase)
        Get
            Return _Diagram?.AllJoins
        End Get
    End Property

    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
        _Diagram = Template.FindName("Diagram", Me)
    End Sub

End Class
End Namespace
