' Lists the Parameter objects of a parameter-dependent object and edits them in a PanelParametro
' window, which receives the item, DataTarget, ParameterDependent and Catalog. Setting Catalog
' recomputes CatalogParameters, the keys of the catalog's parameters. Changing either Catalog or
' ParameterDependent recomputes IsManagingCatalogParameters. Delete uses both values to restore a
' catalog parameter that a list for another object tried to remove.
Imports ValmeZo
Imports Crono.Sql
Imports DorsaVel.Paneles
Imports System.Windows
Imports System.Windows.Controls

Namespace Controls
''' <summary>
''' Lista que busca y edita los parámetros del dataLevel proveniente
''' </summary>
Public Class ListViewManageParameters
    Inherits ListViewBase(Of Parameter)

    ''' ----------------------------------------------------------------------------------------------------
    Public Shared ReadOnly ParameterDependentProperty As DependencyProperty = DependencyProperty.Register("ParameterDependent", GetType(IParameterDependent), GetType(ListViewManageParameters), New FrameworkPropertyMetadata(AddressOf OnIsManagingCatalogParametersMightHaveChanged))

    ''' ----------------------------------------------------------------------------------------------------
    Public Shared ReadOnly CatalogProperty As DependencyProperty = DependencyProperty.Register("Catalog", GetType(ICommonCatalog), GetType(ListViewManageParameters), New FrameworkPropertyMetadata(AddressOf OnCatalogPropertyChanged))

    ''' ----------------------------------------------------------------------------------------------------
    Private Shared ReadOnly CatalogParametersPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly("CatalogParameters", _
        GetType(IEnumerable(Of String)), GetType(ListViewManageParameters), New FrameworkPropertyMetadata(New List(Of String)))
    ''' <summary>
    ''' The default is one empty list shared through the metadata. Clearing Catalog stores Nothing
    ''' instead, so readers go through EmptyIfNull.
    ''' </summary>
    Public Shared ReadOnly CatalogParametersProperty As DependencyProperty = CatalogParametersPropertyKey.DependencyProperty

    Private Shared ReadOnly IsManagingCatalogParametersPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly("IsManagingCatalogParameters",
            GetType(Boolean), GetType(ListViewManageParameters), New FrameworkPropertyMetadata(False))
    Public Shared ReadOnly IsManagingCatalogParametersProperty As DependencyProperty = IsManagingCatalogParametersPropertyKey.DependencyProperty


    ''' ----------------------------------------------------------------------------------------------------
    Shared Sub New()
        OverrideTemplate(GetType(ListViewManageParameters))
        Dim resourcesDictionaries As New ResourceDictionary With {
            .Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/ParameterStyles.xaml", UriKind.Absolute)
        }
        ItemTemplatePropertyKey.OverrideMetadata(GetType(ListViewManageParameters), _
            New FrameworkPropertyMetadata(resourcesDictionaries("ParameterTemplate")))
    End Sub

    ''' ----------------------------------------------------------------------------------------------------
    Public Property ParameterDependent As IParameterDependent
        Get
            Return GetValue(ParameterDependentProperty)
        End Get
        Set(value As IParameterDependent)
            SetValue(ParameterDependentProperty, value)
        End Set
    End Property

    ''' ----------------------------------------------------------------------------------------------------
    Public Property Catalog As ICommonCatalog
        Get
            Return GetValue(CatalogProperty)
        End Get
        Set(value As ICommonCatalog)
            SetValue(CatalogProperty, value)
        End Set
    End Property

    ''' ----------------------------------------------------------------------------------------------------
    Private Shared Sub OnCatalogPropertyChanged(lvmp As ListViewManageParameters, e As DependencyPropertyChangedEventArgs)
        ' Tests e.NewValue but reads the keys through lvmp.Catalog, which already returns the new
        ' value when the callback runs.
        If e.NewValue Is Nothing Then
            lvmp.SetValue(CatalogParametersPropertyKey, Nothing)
        Else
            ' Stores a deferred LINQ Select query rather than a copied list, so the keys are
            ' produced each time CatalogParameters is enumerated.
            lvmp.SetValue(CatalogParametersPropertyKey, lvmp.Catalog.Parameters.EmptyIfNull.Select(Function(p As Parameter) p.Key))
        End If

        ' Called directly because a new Catalog can also flip IsManagingCatalogParameters.
        ListViewManageParameters.OnIsManagingCatalogParametersMightHaveChanged(lvmp, e)
    End Sub

    ''' ----------------------------------------------------------------------------------------------------
    Public ReadOnly Property CatalogParameters As IEnumerable(Of String)
        Get
            Return GetValue(CatalogParametersProperty)
        End Get
    End Property

    ''' ----------------------------------------------------------------------------------------------------
    Public ReadOnly Property IsManagingCatalogParameters As Boolean
        Get
            Return GetValue(IsManagingCatalogParametersProperty)
        End Get
    End Property

    ''' ----------------------------------------------------------------------------------------------------
    Private Shared Sub OnIsManagingCatalogParametersMightHaveChanged(lvmp As ListViewManageParameters, e As DependencyPropertyChangedEventArgs)
        ' True only when a catalog is set and ParameterDependent is that very object, compared by
        ' reference with Is. Equal but distinct objects give False.
        lvmp.SetValue(ListViewManageParameters.IsManagingCatalogParametersPropertyKey, lvmp.Catalog IsNot Nothing AndAlso lvmp.Catalog Is lvmp.ParameterDependent)
    End Sub

    ''' ----------------------------------------------------------------------------------------------------
    Public Overrides ReadOnly Property Caption() As String
        Get
            Return Nothing
        End Get
    End Property

    ''' ----------------------------------------------------------------------------------------------------
    Public Overrides ReadOnly Property ButtonNewCaption As String
        Get
            Return ValmeZo.Language.Literals.NewParameter
        End Get
    End Property

#Region "VerObjetosCommand   "
    ''' ----------------------------------------------------------------------------------------------------
    Private _VerObjetosCommand As Comando
    Public Sub New()
        ' The command passes its argument to VerObjetos, and its last lambda is true only for a
        ' non-Nothing argument.
        VerObjetosCommand = New Comando(ValmeZo.Language.Literals.SeeObjectThatUseThisParameter, Sub(param) VerObjetos(param), Function(param) param IsNot Nothing)

        ' Rebuilds ItemCommands with the two base commands. The rename below affects the objects
        ' already in this array.
        ItemCommands = New Comando() {EditCommand, DeleteCommand}
        EditCommand.Name = ValmeZo.Language.Literals.Properties
    End Sub

    Public Property VerObjetosCommand() As Comando
        Get
            Return _VerObjetosCommand
        End Get
        Set(value As Comando)
            _VerObjetosCommand = value
        End Set
    End Property
#End Region

    ''' ----------------------------------------------------------------------------------------------------
    Protected Overrides Function CreateNewItem() As Parameter
        Dim nP As New Parameter
        ' A True result returns the new Parameter for base NewItem to append; anything else yields
        ' Nothing, and nothing is added.
        If VentanaBase.MostrarVentana(New PanelParametro(nP, DataTarget, ParameterDependent, Catalog)) Then
            Return nP
        Else
            Return Nothing
        End If
    End Function

    ''' ----------------------------------------------------------------------------------------------------
    Public Overrides Sub Edit(item As Parameter)
        ' Skips base Edit entirely: no replacement, no ListView refresh and no
        ' OnItemsCollectionChanged. Any change is whatever the window does to the item and
        ' DataTarget.
        EditItem(item)
    End Sub

    ''' ----------------------------------------------------------------------------------------------------
    Protected Overrides Function EditItem(item As Parameter) As Parameter
        ' The window's result is discarded, and Nothing is returned in every case.
        Call VentanaBase.MostrarVentana(New PanelParametro(item, DataTarget, ParameterDependent, Me.Catalog))
        Return Nothing
    End Function

    ''' ----------------------------------------------------------------------------------------------------
    Public Overrides Sub Delete(parameter As Parameter)
        ' Unlike base Delete, a Nothing parameter does nothing, and OnItemsCollectionChanged is
        ' never raised.
        If parameter IsNot Nothing Then
            If UserInteraction.Question(String.Format(ValmeZo.Language.Literals.AskWantDeleteTheParameterParameter, parameter.Key)) Then
                Me.DataTarget.Remove(parameter)

                ' Example: the catalog defines Year and this list edits another object. Deleting
                ' Year removes it, finds Year in CatalogParameters, shows the message and appends
                ' a Clone of the catalog's Year parameter, so it reappears at the end. When the
                ' list edits the catalog itself, the removal stands.
                If Not Me.IsManagingCatalogParameters AndAlso Me.CatalogParameters.EmptyIfNull.Contains(parameter.Key) Then
                    UserInteraction.Box(String.Format(ValmeZo.Language.Literals.TheParameterParameterIsCatalogParameterAndCannotDelete, parameter.Key))
                    Me.DataTarget.Add(Me.Catalog.Parameters.First(Function(param As Parameter) param.Key.EsEquivalente(parameter.Key)).Clone)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Show a form with nodes that had selected object that use the parameter
    ''' </summary>
    Private Sub VerObjetos(p As Parameter)
        Dim objetos As IEnumerable(Of ICommonBusinessItem) = Me.Catalog.ObjetosQueUsanElParametro(p)

        ' IsNullOrEmpty covers both Nothing and an empty result, so a message with the key is
        ' shown instead of the window.
        If objetos.IsNullOrEmpty Then
            UserInteraction.Box(String.Format(ValmeZo.Language.Literals.NoObjectInCatalogUsesTheParameterParameterBetweenQuotes, p.Key))
        Else
            ' Each catalog item is kept only if IncluyeAlgunObjetoDe finds any of objetos in it,
            ' then wrapped in a NodoCronoObjetosBuscados that also receives objetos. ToList builds
            ' the whole list before the window opens.
            PanelMostrarNodos.Mostrar(String.Format(ValmeZo.Language.Literals.ObjectsUsingParameter, p.Key),
                                      Me.Catalog.Items.Select(Of ICommonBusinessItem)(Function(obj As IBusinessItem) obj) _
                                      .Where(Function(obj As ICommonBusinessItem) obj.IncluyeAlgunObjetoDe(objetos)) _
                                      .Select(Function(obj As ICommonBusinessItem) New NodoCronoObjetosBuscados(obj, objetos)) _
                                      .ToList())
        End If
    End Sub

End Class
End Namespace
