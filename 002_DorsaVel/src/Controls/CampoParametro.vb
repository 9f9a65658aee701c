' Lets the user pick a business item from a catalog as the value of a parameter. The command
' builds a node tree from Catalogo, keeps only the nodes whose object Guid the parameter allows,
' preselects the node holding the current value, and opens a single-node picker that rejects
' folders and filters. A confirmed pick is wrapped in a new SydadexExpression and stored as the
' parameter value. The control's look comes from a template loaded from a XAML resource dictionary
' in the constructor.
Imports System.Windows
Imports System.Windows.Controls
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel.Paneles

Namespace Controls
Public Class CampoParametro
  Inherits Control

#Region "ParameterDependent y Catalog"

  Public Shared ReadOnly Property ParametroProperty As DependencyProperty = _
                         DependencyProperty.Register("Parametro", GetType(Parameter), GetType(CampoParametro))

  Public Property Parametro As Parameter
    Get
      Return GetValue(ParametroProperty)
    End Get
    Set(value As Parameter)
      SetValue(ParametroProperty, value)
    End Set
  End Property

  Public Shared ReadOnly Property ParameterDependentProperty As DependencyProperty = _
                          DependencyProperty.Register("ParameterDependent", GetType(IParameterDependent), GetType(CampoParametro))

  Public Property ParameterDependent As IParameterDependent
    Get
      Return GetValue(ParameterDependentProperty)
    End Get
    Set(value As IParameterDependent)
      SetValue(ParameterDependentProperty, value)
    End Set
  End Property

  Public Shared ReadOnly Property CatalogoProperty As DependencyProperty = _
                          DependencyProperty.Register("Catalogo", GetType(ICommonCatalog), GetType(CampoParametro))

  Public Property Catalogo As ICommonCatalog
    Get
      Return GetValue(CatalogoProperty)
    End Get
    Set(value As ICommonCatalog)
      SetValue(CatalogoProperty, value)
    End Set
  End Property

#End Region

  Private _SelectCatalogObjectCommand As New Comando(AddressOf SelectCatalogObject)

  Public ReadOnly Property SelectCatalogObjectCommand As Comando
    Get
      Return _SelectCatalogObjectCommand
    End Get
  End Property

  ''' <summary>
  ''' Parametro and Catalogo must be set before this runs, since both are dereferenced without
  ''' checks.
  ''' </summary>
  Private Sub SelectCatalogObject()
    ' Builds a matcher by reference identity, so only the node whose Objeto is the very same
    ' instance as the current value is preselected; an equal but distinct object does not match.
    Dim fn As Func(Of ICommonBusinessItem, Predicate(Of NodoSydadexObjeto)) =
      Function(item As ICommonBusinessItem)
        Return Function(n As NodoSydadexObjeto) n.Objeto Is item
      End Function
    Dim selNodeToMatch As Predicate(Of NodoSydadexObjeto) = Nothing
    ' The null-conditional covers a parameter with no Value; when the value is not a business
    ' item, nothing is preselected.
    If Parametro.Value?.Value IsNot Nothing AndAlso TypeOf Parametro.Value.Value Is ICommonBusinessItem Then
      selNodeToMatch = fn(DirectCast(Parametro.Value.Value, ICommonBusinessItem))
    End If
    'si nunca se crearon los nodos los creamos pero sin eventos para que se creen al abrir el folder despues
    Dim nodosCat As New NodoSydadexObjetos(Catalogo)
    nodosCat.ActualizarSinEventos()
    ' A null or empty Guid list means no restriction; otherwise a node is kept only if its
    ' object's Guid is in the list, so a list holding one Guid yields only the nodes for that one
    ' item.
    Dim nodos As IEnumerable(Of NodoSydadexObjeto) = nodosCat.FindNodes(Of NodoSydadexObjeto)(
      Function(n As NodoSydadexObjeto) _
        Parametro.AvailableBusinessItemsGuids.IsNullOrEmpty OrElse Parametro.AvailableBusinessItemsGuids.Contains(n.Objeto.Guid), True)
    Dim selNodoOptions As New PanelSeleccionNodoOptions(Of NodoSydadexObjeto)(nodos) With {
      .Title = ValmeZo.Language.Literals.BusinessItem,
      .SelectionValidator = AddressOf ValidateSelectedBusinessItem,
      .DefaultSelected = selNodeToMatch}
    ' When no node is returned, the previous choice is kept.
    Dim nodoSeleccionado = PanelSeleccionNodo.SelectSingleNode(selNodoOptions)
    If nodoSeleccionado IsNot Nothing Then
      ' Replaces the parameter value with a fresh expression rather than changing the old one.
      Parametro.Value = New SydadexExpression(nodoSeleccionado.Objeto)
    End If
  End Sub

  ''' <summary>
  ''' Accepts only plain business items; a folder, a filter or a node of another type shows a
  ''' message and returns False so the selection is rejected.
  ''' </summary>
  Private Function ValidateSelectedBusinessItem(n As Nodo) As Boolean
    If TypeOf n Is NodoSydadexObjeto AndAlso Not DirectCast(n, NodoSydadexObjeto).Objeto.EsCarpeta AndAlso Not DirectCast(n, NodoSydadexObjeto).Objeto.EsFiltro Then
      Return True
    Else
      UserInteraction.Box(ValmeZo.Language.Literals.YouMustSelectaBusinessItem)
      Return False
    End If
  End Function

  ''' <summary>
  ''' Loads the dictionary from the DorsaVel assembly and uses the entry keyed by this type as the
  ''' Template.
  ''' </summary>
  Public Sub New()
    Dim rd As New ResourceDictionary With {
      .Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/CampoParametroTemplate.xaml", UriKind.Absolute)}
    Template = rd(GetType(CampoParametro))
  End Sub

End Class

End Namespace
