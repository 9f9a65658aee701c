' A templated WPF control that shows a catalog tree and a value list defined in its template. A
' double-click on the value list is forwarded as ObjetoFiltradoDoubleClick, carrying the list's
' object and its selected values. The catalog and the node settings arrive through dependency
' properties for the template to bind. OnApplyTemplate must run before TreeViewCatalog is set and
' before double-clicks are forwarded. The constructor applies the template at once only when
' CurrentDomain.IsTesting is true; otherwise WPF applies it in the usual way.
Imports ValmeZo

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Imports Crono.Sql
Imports DorsaVel.Interfaces
Imports DorsaVel.Controls

Namespace Reports

Public Class ControlCatalogo
    Inherits Control

    Public Delegate Sub ObjetoFiltradoDoubleClickEventHandler(sender As Object, objetoFiltrado As ObjetoFiltrado)

    Public Shared ReadOnly CatalogoProperty As DependencyProperty =
        DependencyProperty.Register("Catalogo", GetType(ICommonCatalog), GetType(ControlCatalogo))
    Public Shared ReadOnly AllowDragFoldersProperty As DependencyProperty =
        DependencyProperty.Register("AllowDragFolders", GetType(Boolean), GetType(ControlCatalogo))
    Public Shared ReadOnly CatalogNodeTypeProperty As DependencyProperty =
        DependencyProperty.Register("CatalogNodeType", GetType(Type), GetType(ControlCatalogo))
    Public Shared ReadOnly CatalogNodeParametersProperty As DependencyProperty =
        DependencyProperty.Register("CatalogNodeParameters", GetType(IEnumerable(Of Object)), GetType(ControlCatalogo))

    Shared Sub New()
        ' The template is looked up by this control's type in a dictionary from the DorsaVel
        ' assembly. It becomes the default Template for every instance.
        Dim rd As New ResourceDictionary With {.Source = New Uri("pack://application:,,,/DorsaVel;component/EditorConsulta/Controls/ControlCatalogoTemplate.xaml", UriKind.Absolute)}
        TemplateProperty.OverrideMetadata(GetType(ControlCatalogo), New FrameworkPropertyMetadata(rd(GetType(ControlCatalogo))))
    End Sub

    Public Sub New()
        If CurrentDomain.IsTesting Then
            ApplyTemplate()
        End If
    End Sub

    Public Property Catalogo As ICommonCatalog
        Get
            Return GetValue(CatalogoProperty)
        End Get
        Set(value As ICommonCatalog)
            SetValue(CatalogoProperty, value)
        End Set
    End Property

    Public Property AllowDragFolders As Boolean
        Get
            Return CBool(GetValue(AllowDragFoldersProperty))
        End Get
        Set(value As Boolean)
            SetValue(AllowDragFoldersProperty, value)
        End Set
    End Property

    Public Property CatalogNodeType As Type
        Get
            Return GetValue(CatalogNodeTypeProperty)
        End Get
        Set(value As Type)
            SetValue(CatalogNodeTypeProperty, value)
        End Set
    End Property

    Public Property CatalogNodeParameters As IEnumerable(Of Object)
        Get
            Return GetValue(CatalogNodeParametersProperty)
        End Get
        Set(value As IEnumerable(Of Object))
            SetValue(CatalogNodeParametersProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Set only by OnApplyTemplate through its backing field, so it is Nothing until the template
    ''' has been applied.
    ''' </summary>
    Public ReadOnly Property TreeViewCatalog As TreeViewExtendido

    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()

        ' FindName yields Nothing when the template has no part with this name, and the property
        ' is then Nothing.
        _TreeViewCatalog = CType(Template.FindName("PART_CatalogTreeView", Me), TreeViewExtendido)

        ' The template must contain a ControlListValores named PART_ValueList, since the handler
        ' is attached to it without a null check.
        Dim ValueList = CType(Template.FindName("PART_ValueList", Me), ControlListValores)
        AddHandler ValueList.ListaDobleClick, AddressOf Me.ControlListValores_ListaDobleClick
    End Sub

    Public Event ObjetoFiltradoDoubleClick As ObjetoFiltradoDoubleClickEventHandler

    ''' <summary>
    ''' The raised event's sender is the value list, not this control. The ObjetoFiltrado pairs the
    ''' list's Objeto with its current ValoresSeleccionados.
    ''' </summary>
    Private Sub ControlListValores_ListaDobleClick(sender As Object, e As MouseButtonEventArgs)
        Dim ctr = TryCast(sender, ControlListValores)

        If ctr IsNot Nothing Then
            RaiseEvent ObjetoFiltradoDoubleClick(ctr, New ObjetoFiltrado(ctr.Objeto, ctr.ValoresSeleccionados))
        End If
    End Sub

End Class

End Namespace
