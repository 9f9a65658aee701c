Imports ValmeZo

Namespace Paneles
''' <summary>
''' The picker of one business item of a catalog: a combo box over the items of SourceCatalog (all
''' its items that are not folders, or, when SoloPermitirObjeto names kinds - "Filtro", "Fecha",
''' "FiltroFecha" - only filter items and/or date items), showing TextoVacio while nothing is
''' picked; the item picked is BusinessItem. The variables, relation depth and filter-button
''' settings are kept for the item searches of the catalog.
''' </summary>
Public Class PanelPropiedadObjetoNegocio
    Inherits ComboBox

    ''' <summary>
    ''' BusinessItem binds two-way by default, so a binding on it without a Mode also writes the
    ''' picked item back to its source.
    ''' </summary>
    Public Shared ReadOnly BusinessItemProperty As DependencyProperty = DependencyProperty.Register("BusinessItem", GetType(ICommonBusinessItem), GetType(PanelPropiedadObjetoNegocio), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))
    ''' <summary>
    ''' Each new catalog rebuilds the item list through Actualizar.
    ''' </summary>
    Public Shared ReadOnly SourceCatalogProperty As DependencyProperty = DependencyProperty.Register("SourceCatalog", GetType(ICommonCatalog), GetType(PanelPropiedadObjetoNegocio), New FrameworkPropertyMetadata(Nothing, AddressOf OnSourceCatalogChanged))
    Public Shared ReadOnly SoloPermitirObjetoProperty As DependencyProperty = DependencyProperty.Register("SoloPermitirObjeto", GetType(String), GetType(PanelPropiedadObjetoNegocio), New FrameworkPropertyMetadata(Nothing, AddressOf OnSoloPermitirObjetoChanged))
    ''' <summary>
    ''' A new placeholder text is shown only while no item is picked.
    ''' </summary>
    Public Shared ReadOnly TextoVacioProperty As DependencyProperty = DependencyProperty.Register("TextoVacio", GetType(String), GetType(PanelPropiedadObjetoNegocio), New FrameworkPropertyMetadata(Nothing, AddressOf OnTextoVacioChanged))
    ''' <summary>
    ''' This property and the next three have no change callback. Setting them never rebuilds
    ''' ItemsSource or changes Text.
    ''' </summary>
    Public Shared ReadOnly VerVariablesProperty As DependencyProperty = DependencyProperty.Register("VerVariables", GetType(Boolean), GetType(PanelPropiedadObjetoNegocio), New FrameworkPropertyMetadata(False))
    Public Shared ReadOnly NivelMaximoBusquedaRelacionesProperty As DependencyProperty = DependencyProperty.Register("NivelMaximoBusquedaRelaciones", GetType(Integer), GetType(PanelPropiedadObjetoNegocio), New FrameworkPropertyMetadata(0))
    Public Shared ReadOnly ParameterDependentProperty As DependencyProperty = DependencyProperty.Register("ParameterDependent", GetType(IParameterDependent), GetType(PanelPropiedadObjetoNegocio), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly IsSelectFilterVisibleProperty As DependencyProperty = DependencyProperty.Register("IsSelectFilterVisible", GetType(Boolean), GetType(PanelPropiedadObjetoNegocio), New FrameworkPropertyMetadata(False))

    ''' <summary>
    ''' Bindings and XAML call SetValue directly and skip this wrapper, so any logic added to the
    ''' setter would not run for them.
    ''' </summary>
    Public Property BusinessItem As ICommonBusinessItem
        Get
            Return GetValue(BusinessItemProperty)
        End Get
        Set(value As ICommonBusinessItem)
            SetValue(BusinessItemProperty, value)
        End Set
    End Property

    Public Property SourceCatalog As ICommonCatalog
        Get
            Return GetValue(SourceCatalogProperty)
        End Get
        Set(value As ICommonCatalog)
            SetValue(SourceCatalogProperty, value)
        End Set
    End Property

    Public Property SoloPermitirObjeto As String
        Get
            Return GetValue(SoloPermitirObjetoProperty)
        End Get
        Set(value As String)
            SetValue(SoloPermitirObjetoProperty, value)
        End Set
    End Property

    Public Property TextoVacio As String
        Get
            Return GetValue(TextoVacioProperty)
        End Get
        Set(value As String)
            SetValue(TextoVacioProperty, value)
        End Set
    End Property

    Public Property VerVariables As Boolean
        Get
            Return GetValue(VerVariablesProperty)
        End Get
        Set(value As Boolean)
            SetValue(VerVariablesProperty, value)
        End Set
    End Property

    Public Property NivelMaximoBusquedaRelaciones As Integer
        Get
            Return GetValue(NivelMaximoBusquedaRelacionesProperty)
        End Get
        Set(value As Integer)
            SetValue(NivelMaximoBusquedaRelacionesProperty, value)
        End Set
    End Property

    Public Property ParameterDependent As IParameterDependent
        Get
            Return GetValue(ParameterDependentProperty)
        End Get
        Set(value As IParameterDependent)
            SetValue(ParameterDependentProperty, value)
        End Set
    End Property

    Public Property IsSelectFilterVisible As Boolean
        Get
            Return GetValue(IsSelectFilterVisibleProperty)
        End Get
        Set(value As Boolean)
            SetValue(IsSelectFilterVisibleProperty, value)
        End Set
    End Property

    Public Sub New()
        DisplayMemberPath = "Name"
        ' Editable but read-only lets Text show the placeholder while the user still cannot type
        ' free text.
        IsEditable = True
        IsReadOnly = True
        ' SelectedItem is bound two-way to this control's own BusinessItem. Picking a row sets
        ' BusinessItem, and setting BusinessItem selects that item when it is in ItemsSource.
        SetBinding(SelectedItemProperty, New Binding(NameOf(BusinessItem)) With {.Source = Me, .Mode = BindingMode.TwoWay})
    End Sub

    ''' <summary>The items offered: SourceCatalog's items, restricted by SoloPermitirObjeto.</summary>
    Public Function ObjetosPermitidos() As IEnumerable(Of ICommonBusinessItem)
        ' Without a catalog the picker offers an empty list rather than failing.
        If SourceCatalog Is Nothing Then Return Enumerable.Empty(Of ICommonBusinessItem)
        Dim items = SourceCatalog.AllBusinessItems.Where(Function(bi) Not bi.EsCarpeta)
        Dim solo = If(SoloPermitirObjeto, String.Empty)
        ' These are ordinal, case-sensitive substring tests. "FiltroFecha" sets both flags.
        ' "Fecha" sets only fechas, so only DateItem items or items whose DataType is Date remain.
        ' "filtro" in lower case sets neither, and every non-folder item is offered.
        Dim filtros = solo.Contains("Filtro")
        Dim fechas = solo.Contains("Fecha")
        If filtros OrElse fechas Then
            ' With both flags set, an item stays if it is a filter or a date item; it need not be
            ' both.
            items = items.Where(Function(bi) (filtros AndAlso bi.EsFiltro) OrElse (fechas AndAlso (bi.ObjectNature = ObjectNature.DateItem OrElse bi.DataType Is GetType(Date))))
        End If
        ' Materialized once, so ItemsSource does not query the catalog again each time it
        ' enumerates.
        Return items.ToList
    End Function

    Private Sub Actualizar()
        ItemsSource = ObjetosPermitidos()
        ' The placeholder goes into Text after ItemsSource is replaced, and only while nothing is
        ' picked.
        If BusinessItem Is Nothing Then Text = TextoVacio
    End Sub

    Private Shared Sub OnSourceCatalogChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, PanelPropiedadObjetoNegocio).Actualizar()
    End Sub

    Private Shared Sub OnSoloPermitirObjetoChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, PanelPropiedadObjetoNegocio).Actualizar()
    End Sub

    Private Shared Sub OnTextoVacioChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim panel = DirectCast(d, PanelPropiedadObjetoNegocio)
        If panel.BusinessItem Is Nothing Then panel.Text = panel.TextoVacio
    End Sub
End Class
End Namespace
