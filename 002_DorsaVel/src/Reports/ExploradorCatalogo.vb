' A WPF content control that hosts a catalog browser and passes its settings and events through to
' it. The constructor assigns the control template from a resource dictionary loaded by pack URI,
' keyed by this control's type. OnApplyTemplate then finds the inner ControlCatalogo and relays
' its filtered-object double-click as this control's own event. Dependency properties carry the
' catalog, its width (default 275), visibility (default Visible), expanded state (default True)
' and the node type and parameters. IControlWithCatalogView is served by exposing the inner tree
' view and by expanding the catalog when a business item is located.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports ValmeZo
Imports Crono.Sql

Namespace Reports
Public Class ExploradorCatalogo
  Inherits ContentControl
  Implements IControlWithCatalogView

#Region "Constructor"
  Sub New()
    'SOLUCION: Se carga el template a mano ya que se duplican los controles del explorador catálogo
    Dim resourceDictionary As ResourceDictionary = New ResourceDictionary With {.Source = New Uri("pack://application:,,,/DorsaVel;component/EditorConsulta/Controls/ExploradorCatalogoTemplate.xaml", UriKind.Absolute)}
    ' The template is looked up in the dictionary under this control's type as key.
    Template = CType(resourceDictionary(GetType(ExploradorCatalogo)), ControlTemplate)
    If CurrentDomain.IsTesting Then
      ' In test runs the template is applied right in the constructor, so OnApplyTemplate and the
      ' part lookup run without the control being shown.
      ApplyTemplate()
    End If
  End Sub


  'CATALOGO
  Private _CatalogControl As ControlCatalogo

  Public Overrides Sub OnApplyTemplate()
    MyBase.OnApplyTemplate()
    ' The template must hold an element named ControlCatalogo of that type, because the handler
    ' below is attached to it.
    Me._CatalogControl = CType(Template.FindName("ControlCatalogo", Me), ControlCatalogo)
    If CurrentDomain.IsTesting Then
      ' In test runs the inner control's template is applied too, so its own parts exist before
      ' anything reaches its tree view.
      CType(_CatalogControl, FrameworkElement).ApplyTemplate()
    End If
    AddHandler Me._CatalogControl.ObjetoFiltradoDoubleClick, AddressOf OnObjetoFiltradoDoubleClick
  End Sub


#End Region

  ''' <summary>
  ''' This property has no default metadata, so Catalogo starts as Nothing.
  ''' </summary>
  Public Shared ReadOnly CatalogoProperty As DependencyProperty = DependencyProperty.Register("Catalogo", GetType(ICommonCatalog), GetType(ExploradorCatalogo))

  ''' <summary>
  ''' Default width of 275 device-independent units.
  ''' </summary>
  Public Shared ReadOnly CatalogoWidthProperty As DependencyProperty = DependencyProperty.Register("CatalogoWidth", GetType(Double), GetType(ExploradorCatalogo), New FrameworkPropertyMetadata(275.0R))

  ''' <summary>
  ''' Visible by default, so the catalog shows unless a binding hides it.
  ''' </summary>
  Public Shared ReadOnly CatalogoVisibilityProperty As DependencyProperty = DependencyProperty.Register("CatalogoVisibility", GetType(Visibility), GetType(ExploradorCatalogo), New FrameworkPropertyMetadata(Visibility.Visible))

  Public Shared ReadOnly IsCatalogExpandedProperty As DependencyProperty = DependencyProperty.Register("IsCatalogExpanded", GetType(Boolean), GetType(ExploradorCatalogo), New FrameworkPropertyMetadata(True))


  Public Property Catalogo As ICommonCatalog
    Get
      Return CType(GetValue(CatalogoProperty), ICommonCatalog)
    End Get
    Set(value As ICommonCatalog)
      SetValue(CatalogoProperty, value)
    End Set
  End Property


  Public Property CatalogoWidth As Double
    Get
      Return CDbl(GetValue(CatalogoWidthProperty))
    End Get
    Set(ByVal value As Double)
      SetValue(CatalogoWidthProperty, value)
    End Set
  End Property

  Public Property CatalogoVisibility As Visibility
    Get
      Return CType(GetValue(CatalogoVisibilityProperty), Visibility)
    End Get
    Set(ByVal value As Visibility)
      SetValue(CatalogoVisibilityProperty, value)
    End Set
  End Property

  Public Property IsCatalogExpanded As Boolean
    Get
      Return CBool(GetValue(IsCatalogExpandedProperty))
    End Get
    Set(ByVal value As Boolean)
      SetValue(IsCatalogExpandedProperty, value)
    End Set
  End Property

  'Objetos del catalogo
  Public Shared ReadOnly CatalogNodeTypeProperty As DependencyProperty = DependencyProperty.Register("CatalogNodeType", GetType(Type), GetType(ExploradorCatalogo))
  ''' <summary>
  ''' The node type and parameters are only stored here.
  ''' </summary>
  Public Shared ReadOnly CatalogNodeParametersProperty As DependencyProperty = DependencyProperty.Register("CatalogNodeParameters", GetType(IEnumerable(Of Object)), GetType(ExploradorCatalogo))

  Public Property CatalogNodeType As Type
    Get
      Return CType(GetValue(CatalogNodeTypeProperty), Type)
    End Get
    Set(ByVal value As Type)
      SetValue(CatalogNodeTypeProperty, value)
    End Set
  End Property
  Public Property CatalogNodeParameters As IEnumerable(Of Object)
    Get
      Return CType(GetValue(CatalogNodeParametersProperty), IEnumerable(Of Object))
    End Get
    Set(ByVal value As IEnumerable(Of Object))
      SetValue(CatalogNodeParametersProperty, value)
    End Set
  End Property

#Region "Events"
  ''' <summary>
  ''' Raised with the inner control's sender passed through unchanged.
  ''' </summary>
  Public Event ObjetoFiltradoDoubleClick(ByVal sender As Object, ByVal objetoFiltrado As ObjetoFiltrado)

  Private Sub OnObjetoFiltradoDoubleClick(ByVal sender As Object, ByVal objetoFiltrado As ObjetoFiltrado)
    RaiseEvent ObjetoFiltradoDoubleClick(sender, objetoFiltrado)
  End Sub
#End Region

  Public Function TreeViewCatalog() As TreeView Implements IControlWithCatalogView.TreeViewCatalog
    ' This returns Nothing until the template has been applied and the part has been found.
    Return Me._CatalogControl?.TreeViewCatalog
  End Function

  Public Sub OnLocalizeBussinesItem() Implements IControlWithCatalogView.OnLocalizeBussinesItem
    ' Locating a business item only forces the catalog open. The tree is reached separately
    ' through TreeViewCatalog.
    IsCatalogExpanded = True
  End Sub
End Class
End Namespace
