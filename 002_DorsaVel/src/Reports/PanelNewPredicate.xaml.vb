' Lets the user pick a catalog item and values and turns that choice into a new filter predicate.
' NewPredicate shows the panel. On accept, GuardarCambios has already made sure a dimension with
' at least one value is chosen, and a predicate is built from it. The advanced command instead
' closes the panel with a flag set, and NewPredicate then seeds a predicate from whatever is
' selected and hands it to PanelPropiedadesFiltro.AbrirNuevoFiltro.
Imports ValmeZo
Imports System.ComponentModel
Imports ValmeZo.Language
Imports Sydadex.Sql

Namespace Reports
Public Class PanelNewPredicate
    Inherits Paneles.PanelBase
    Public Property Catalog As ICommonCatalog
    ''' <summary>
    ''' Set only by OpenAdvancedPredicate; NewPredicate reads it in its not-accepted branch after
    ''' the window closes.
    ''' </summary>
    Private OpenAdvancedFilter As Boolean

    Public ReadOnly Property SelectedBusinessItem() As ICommonBusinessItem
        Get
            ' Only tree nodes of type NodoSydadexBase give a business item. Any other selection
            ' counts as none.
            If TypeOf treeView.SelectedItem Is NodoSydadexBase Then Return DirectCast(treeView.SelectedItem, NodoSydadexBase).Objeto
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property SelectedValues() As IEnumerable(Of Object)
        Get
            ' Read by NewPredicate after the window closes, as the values for the new predicate.
            Return valueList.ValoresSeleccionados
        End Get
    End Property

    Private Sub New(cat As ICommonCatalog)
        MyBase.New(Literals.NewFilter)
        InitializeComponent()
        Catalog = cat
        AcceptIconVisible = False
        MostrarBtnCancelar = True
        DataContext = New Clon(Me)
    End Sub
    Private _OpenAdvancedFilterCommand As Comando = New Comando(AddressOf OpenAdvancedPredicate)
    Public ReadOnly Property OpenAdvancedFilterCommand As Comando
        Get
            Return _OpenAdvancedFilterCommand
        End Get
    End Property

    Public Overrides Function GuardarCambios() As Boolean
        ' Checks run in order (item, dimension, values); the first failure shows its message and
        ' keeps the panel open.
        If SelectedBusinessItem Is Nothing Then
            UserInteraction.Box(Literals.SelectAnItemFromCatalog)
            Return False
        ElseIf Not SelectedBusinessItem.EsDimension Then
            UserInteraction.Box(Literals.SelectADimension)
            Return False
        ElseIf valueList.ValoresSeleccionados.Count = 0 Then
            UserInteraction.Box(Literals.SelectTheValuesToFilterBy)
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub OpenAdvancedPredicate()
        ' Closing, not accepting, is what routes NewPredicate into its advanced branch.
        OpenAdvancedFilter = True
        Close()
    End Sub

    Public Shared Function NewPredicate(
          cat As ICommonCatalog,
          sheet As ISheet
          ) As PredicateBase
        Dim panel As New PanelNewPredicate(cat)
        If Paneles.VentanaBase.MostrarVentana(panel) Then
            Dim Predicado = Common.Predicate.CreatePredicate(New ObjetoFiltrado(panel.SelectedBusinessItem, panel.SelectedValues))
            ' Without a sheet the predicate is left as created.
            If sheet IsNot Nothing Then Predicado.FilterInSingleSheet(sheet)
            Return Predicado
        Else
            If panel.OpenAdvancedFilter Then
                Dim Predicado As PredicateBase
                ' The advanced route needs only a non-folder item, not a dimension. With no values
                ' chosen it uses the single value SelectAll.Value.
                If panel.SelectedBusinessItem Is Nothing = False AndAlso panel.SelectedBusinessItem.EsCarpeta = False Then
                    Predicado = Common.Predicate.CreatePredicate(New ObjetoFiltrado(panel.SelectedBusinessItem, If(panel.SelectedValues.IsNullOrEmpty, New Object() {SelectAll.Value}, panel.SelectedValues)))
                Else
                    Predicado = New Common.Predicate
                End If
                ' The catalog is set on the predicate for the advanced editor and cleared again on
                ' the returned one; a Nothing result is passed back as is.
                CType(Predicado, SydadexExpression).Catalog = cat
                If sheet IsNot Nothing Then Predicado.FilterInSingleSheet(sheet)
                Predicado = PanelPropiedadesFiltro.AbrirNuevoFiltro(Predicado, sheet?.Report)
                If Predicado IsNot Nothing Then
                    CType(Predicado, SydadexExpression).Catalog = Nothing
                End If
                Return Predicado
            Else
                ' Cancelled without the advanced command: no predicate.
                Return Nothing
            End If
        End If
    End Function
End Class
End Namespace
