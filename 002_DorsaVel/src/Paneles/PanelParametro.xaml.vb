' Edits one parameter through the Parameter property and, on save, copies it into ParameterSource
' after validation. The View setter and the parameter's DataType are kept in step: OnLoaded picks
' a view from the loaded data type and value, and choosing a view rewrites DataType. Business-item
' restrictions are stored as GUIDs and turned into names through the catalog. A list-of-values
' object is chosen with a validator that accepts only dimensions.
Imports ValmeZo
Imports Sydadex.Sql
Namespace Paneles
Partial Public Class PanelParametro
    Inherits PanelBase

    Public ReadOnly Property Catalog As ICommonCatalog

    Public ReadOnly Property ParameterDependent As IParameterDependent

    Public ReadOnly Property ConstantParameterTypes As IEnumerable(Of EnumItem(Of ParametersDataType))

    Public Property View As PanelParametroViews
        Get
            Return _View
        End Get
        Set(value As PanelParametroViews)
            ' BusinessItem and Expression views force the matching data type. Other views reset it
            ' to String only once a view has already been set (_View nonzero). This lets the first
            ' assignment from OnLoaded keep a loaded type, such as an Integer constant.
            Select Case value
                Case PanelParametroViews.BusinessItem
                    Parameter.DataType = ParametersDataType.BusinessItem
                Case PanelParametroViews.Expression
                    Parameter.DataType = ParametersDataType.Expression
                Case Else
                    If _View <> 0 Then Parameter.DataType = ParametersDataType.[String]
            End Select
            ' Stored after the Select so that the check above still sees the previous view.
            _View = value
        End Set
    End Property
    Private _View As PanelParametroViews

    Public ReadOnly Property AvailableBusinessItems As IEnumerable(Of String)
        Get
            ' The catalog items are listed once. Each stored GUID is looked up, unknown GUIDs are
            ' dropped, and a null GUID list gives an empty result.
            With DirectCast(Catalog, ICatalog).AllItems.ToList()
                Return From guid In Parameter.AvailableBusinessItemsGuids.EmptyIfNull()
                       Let item = .FindItemByIdentifier(guid)
                       Where item IsNot Nothing
                       Select item.Name
            End With
        End Get
    End Property

    Public ReadOnly Property Parameter As Parameter

    Public ReadOnly Property AllowEditKey As Boolean

    Private readonly ParameterSource As Parameter
    Private readonly CurrentParameters As IEnumerable(Of Parameter)

    Private Sub OnLoaded()
        ' With no parameter or no value, View stays at its default and no notification is sent.
        If Parameter?.Value Is Nothing Then Return
        If Parameter.DataType = ParametersDataType.BusinessItem Then
            View = PanelParametroViews.BusinessItem
        ElseIf Parameter.DataType = ParametersDataType.Expression Then
            View = PanelParametroViews.Expression
        ElseIf Parameter.Value.IsConstant() Then
            View = PanelParametroViews.Constant
        Else
            View = PanelParametroViews.Expression
        End If
        Me.NotifySomePropertiesMightHaveChanged()
    End Sub

    Public Property SelectAvailableBusinessItemsCommand As Comando

    Private Sub SelectAvailableBusinessItems()
        ' Nodes whose GUID is already in the stored list start out selected.
        Dim r = PanelSeleccionNodo.SelectMultipleNodes(Of NodoSydadexObjeto)(
            New PanelSeleccionNodoOptions(Of NodoSydadexObjeto)(New NodoSydadexObjetos(Catalog)) With {
                .Title = ValmeZo.Language.Literals.FilterBusinessItems,
                .Description = ValmeZo.Language.Literals.SelectBusinessElementsTahtWillBeAllowedToChoosesWhenAskingTheParameter,
                .DefaultSelected = Function(n) Not Parameter.AvailableBusinessItemsGuids.IsNullOrEmpty() AndAlso Parameter.AvailableBusinessItemsGuids.Contains(n.Objeto.Guid)
            })
        ' Nothing means the dialog was cancelled, so the previous list is kept.
        If r Is Nothing Then Return
        Parameter.AvailableBusinessItemsGuids = r.Select(Function(n) n.Objeto.Guid).ToList()
    End Sub

    Public Property SelectObjectCommand As Comando

    Private Sub SelectObject()
        Dim r = PanelSeleccionNodo.SelectSingleNode(Of NodoSydadexObjeto)(
            New PanelSeleccionNodoOptions(Of NodoSydadexObjeto)(New NodoSydadexObjetos(Catalog)) With {
            .Title = ValmeZo.Language.Literals.ObjectForTheListOfValues,
            .SelectionValidator = AddressOf ValidarObjetoLOV
           })
        ' A cancelled selection leaves r as Nothing, which clears LOVObjectGUID.
        Parameter.LOVObjectGUID = r?.Objeto.Guid
    End Sub

    Private Function ValidarObjetoLOV(n As Nodo) As Boolean
        ' And binds tighter than Or, so a Nothing node passes. Any other node must be a
        ' NodoSydadexObjeto whose object is a dimension.
        If n Is Nothing OrElse TypeOf n Is NodoSydadexObjeto AndAlso DirectCast(DirectCast(n, NodoSydadexObjeto).Objeto, IBusinessItem).EsDimension() Then
            Return True
        End If
        Box(ValmeZo.Language.Literals.YouMustSelectACatalogDimension)
        Return False
    End Function

    Public Overrides Function GuardarCambios() As Boolean
        ' Checks run in order and only the first failure is shown before falling through to Return
        ' False. An empty description is allowed only for Expression parameters.
        If String.IsNullOrEmpty(Parameter.ParamKey) OrElse Parameter.Key.Contains(" ") Then
            BoxWarning(ValmeZo.Language.Literals.YouMustSpecifyACorrectKeyForParameter)
        ElseIf (String.IsNullOrEmpty(Parameter.Description) AndAlso Parameter.DataType <> ParametersDataType.Expression) Then
            BoxWarning(ValmeZo.Language.Literals.YouMustSpecifyParameterName)
        ElseIf Parameter.IsRecursive() Then
            BoxWarning(ValmeZo.Language.Literals.SelectedValuesUsesThisParameterSelectAnotherValueToAvoidRecursion)
        ElseIf Parameter.DataType = ParametersDataType.Expression AndAlso Parameter.Value Is Nothing Then
            BoxWarning(ValmeZo.Language.Literals.TheExpressionMustBeSpecified)
        ElseIf CurrentParameters.Where(Function(v) v IsNot ParameterSource AndAlso v.ParamKey.EsEquivalente(Parameter.ParamKey)).FirstOrDefault() IsNot Nothing Then
            BoxWarning(ValmeZo.Language.Literals.AParameterWithThisKeyAlreadyExists)
        Else
            Try
                ' Any exception from copying or the base save is reported as a bad default value
                ' and returns False.
                ParameterSource.CopyAllFrom(Parameter)
                Return MyBase.GuardarCambios()
            Catch ex As Exception
                Box(ValmeZo.Language.Literals.TheDefaultValueIsBadlyDefined, ex)
            End Try
        End If
        Return False
    End Function
End Class
End Namespace
