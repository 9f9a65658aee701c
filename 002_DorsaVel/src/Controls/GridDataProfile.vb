' Shows the frequency of each value in one table column. Once Catalog, TableName and ColumnName
' are all set, it builds a grouped count query, transpiles it through the catalog and exposes the
' result as SqlDataProfile. The template is loaded from a XAML resource, and the
' GridControlExecute named PART_Grid in it is refreshed when the control loads.
Imports System.Windows
Imports System.Windows.Controls
Imports ValmeZo
Imports Crono.Sql
Namespace Controls
Public Class GridDataProfile
    Inherits Control
    Shared Sub New()
        ' The template is looked up in the assembly's resource dictionary under the
        ' GridDataProfile type as its key.
        Dim rd As New ResourceDictionary With {.Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/GridDataProfileTemplate.xaml", UriKind.Absolute)}
        TemplateProperty.OverrideMetadata(GetType(GridDataProfile), New FrameworkPropertyMetadata(rd(GetType(GridDataProfile))))
    End Sub

    Public Shared ReadOnly CatalogProperty As DependencyProperty = DependencyProperty.Register("Catalog", GetType(ICommonCatalog), GetType(GridDataProfile), New FrameworkPropertyMetadata(AddressOf OnNeededPropertyChanged))
    Public Shared ReadOnly ColumnNameProperty As DependencyProperty = DependencyProperty.Register("ColumnName", GetType(String), GetType(GridDataProfile), New FrameworkPropertyMetadata(AddressOf OnNeededPropertyChanged))
    Public Shared ReadOnly TableNameProperty As DependencyProperty = DependencyProperty.Register("TableName", GetType(String), GetType(GridDataProfile), New FrameworkPropertyMetadata(AddressOf OnNeededPropertyChanged))

    Public Property Catalog As ICommonCatalog
        Get
            Return GetValue(CatalogProperty)
        End Get
        Set
            SetValue(CatalogProperty, Value)
        End Set
    End Property
    Public Property ColumnName As String
        Get
            Return GetValue(ColumnNameProperty)
        End Get
        Set(value As String)
            SetValue(ColumnNameProperty, value)
        End Set
    End Property
    Public Property TableName As String
        Get
            Return GetValue(TableNameProperty)
        End Get
        Set(value As String)
            SetValue(TableNameProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' A change to any of the three properties recomputes the query, and if any of them is missing
    ''' the query is cleared to Nothing.
    ''' </summary>
    Private Shared Sub OnNeededPropertyChanged(gdp As GridDataProfile, e As DependencyPropertyChangedEventArgs)
        If Not gdp.TableName.IsNullOrEmpty AndAlso
           Not gdp.ColumnName.IsNullOrEmpty AndAlso
           gdp.Catalog IsNot Nothing Then
            ' The value is aliased Valores and its count Recuento, and ORDER BY 2 DESC sorts by
            ' the count, so the most frequent values come first.
            Dim sql As String = $"SELECT {gdp.ColumnName.EncorchetaSiToca} AS Valores, COUNT(*) AS Recuento FROM {gdp.TableName.ToIdentifier.FullName} GROUP BY ALL ORDER BY 2 DESC"
            gdp.SqlDataProfile = gdp.Catalog.TranspileSelect(sql)
        Else
            gdp.SqlDataProfile = Nothing
        End If
    End Sub
    Private Shared ReadOnly SqlDataProfilePropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly("SqlDataProfile", GetType(String), GetType(GridDataProfile), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly SqlDataProfileProperty As DependencyProperty = SqlDataProfilePropertyKey.DependencyProperty
    Public Property SqlDataProfile As String
        Get
            Return GetValue(SqlDataProfileProperty)
        End Get
        Protected Set(value As String)
            SetValue(SqlDataProfilePropertyKey, value)
        End Set
    End Property
    Private _GridControlSQL As GridControlExecute
    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
        ' FindName returns Nothing when the template has no PART_Grid, which OnLoad checks for.
        _GridControlSQL = Template.FindName("PART_Grid", Me)
    End Sub
    ''' <summary>
    ''' The grid is refreshed only on Loaded; a later change to SqlDataProfile does not rerun the
    ''' query from here.
    ''' </summary>
    Private Async Sub OnLoad() Handles Me.Loaded
        If _GridControlSQL IsNot Nothing Then
            Await _GridControlSQL.Actualizar
        End If
    End Sub
End Class
End Namespace
