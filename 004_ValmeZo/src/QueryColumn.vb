' Models one column of a query: its expression, alias, formatting, ordering, bundling and totals,
' with many settings falling back to the business item behind the expression when they are not set
' on the column. The expression can be assigned once; it is then tied to the owning Query, and its
' change event clears cached values and raises RequestUpdateEvent. The internal alias numbers
' columns that share an alias within the owning collection. When that alias changes, references
' are renamed in the query at once and queued in the other columns, which apply them the next time
' their expression is read. Totals over data rows come from recombining other columns' totals,
' summing atoms of the expression, or aggregating the column's own data, and default bundles
' depend on whether the column is calculated or a measure.
Imports Sydadex.Sql
Imports ValmeZo.Language
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports ValmeZo.Helpers

''' <summary>
''' IActualizador is met by RequestUpdateEvent, which is raised through LanzarSolicitudActualizar;
''' the settings properties below meet IQueryColumn.
''' </summary>
Public Class QueryColumn
    Implements IActualizador, IQueryColumn

#Region "Propiedades"

#Region "Agregacion"

    ''' <summary>
    ''' Default means no explicit choice; ActualAggregationFunction and AtomizedForAggregation
    ''' resolve that case from the business item or the measure flag.
    ''' </summary>
    Public Property AggregationFunction As AggregationTypes = AggregationTypes.Default Implements IQueryColumn.AggregationFunction

#End Region

#Region "Personalizada"
    Private _ValuesSql As ISydadexConsulta
    ''' <summary>
    ''' The ValuesSql property near the end exposes this same query, cast to ICronoConsulta.
    ''' </summary>
    Public Property DataInputValuesSql As ISydadexConsulta Implements IQueryColumn.DataInputValuesSql
        Get
            Return _ValuesSql
        End Get
        Set(value As ISydadexConsulta)
            _ValuesSql = value
        End Set
    End Property
    ''' <summary>
    ''' Any value other than None makes EsColumnaDataInput true.
    ''' </summary>
    Public Property DataInputType As ColumnDataInputType Implements IQueryColumn.DataInputType

#End Region

#Region "Id"

    Public Property IsKey As Boolean Implements IQueryColumn.IsKey

#End Region

#Region "Alias"
    Private _AutomaticAlias As Boolean
    ''' <summary>
    ''' While true, the Alias getter returns the computed automatic name instead of the stored
    ''' alias, as long as that name is not empty; assigning Alias turns this off.
    ''' </summary>
    Public Property IsAutomaticAlias As Boolean Implements IQueryColumn.IsAutomaticAlias
        Get
            Return _AutomaticAlias
        End Get
        Set(value As Boolean)
            _AutomaticAlias = value
        End Set
    End Property
#End Region

#Region "Formato"
    Public Property Format As IFormat Implements IQueryColumn.Format
#End Region

#Region "Ordenacion"

    Public Property OrderByPosition As Integer Implements IQueryColumn.OrderByPosition
    Public Property IsDescending As Boolean Implements IQueryColumn.IsDescending

    ''' <summary>
    ''' Starts at -1 and is only stored here; OrderBy uses OrderByPosition and IsDescending, not
    ''' this value.
    ''' </summary>
    Private _Orden As Integer = -1
    Public Property Order As Integer Implements IQueryColumn.Order
        Get
            Return _Orden
        End Get
        Set(value As Integer)
            _Orden = value
        End Set
    End Property

    Private _ModoOrden As OrderMode = Common.OrderMode.None
    Public Property OrderMode As OrderMode Implements IQueryColumn.OrderMode
        Get
            Return _ModoOrden
        End Get
        Set(value As OrderMode)
            _ModoOrden = value
        End Set
    End Property

#End Region

#Region "Alineacion"
    Public Property Alignment As Alignment = Common.Alignment.Auto Implements IQueryColumn.Alignment
#End Region

#Region "Alias"
    Private _Alias As String
    Private _LastAliasInterno As String

    ''' <summary>
    ''' Gives a unique name among columns with the same alias, by 1-based position in the
    ''' collection: with two columns aliased "Sales", the first gets "Sales_1" and the second
    ''' "Sales_2", while a lone "Sales" stays "Sales". Reading it has a side effect: the last result
    ''' is remembered, and a different result triggers renaming of references to the old name.
    ''' </summary>
    Public ReadOnly Property AliasInterno As String
        Get
            Dim lstColumnasConAliasIgual = ColumnasConAliasIguales()
            Dim res As String
            If lstColumnasConAliasIgual.Count > 1 Then
                res = $"{[Alias]}_{lstColumnasConAliasIgual.IndexOf(Me) + 1}"
            Else
                res = [Alias]
            End If
            ' On the first read there is no earlier name, so nothing is renamed; renames only
            ' happen on a read after the alias or the set of duplicates has changed.
            If _LastAliasInterno IsNot Nothing AndAlso res <> _LastAliasInterno Then
                ReplaceOldReferencesToMeWhenNeeded(_LastAliasInterno, res)
            End If
            _LastAliasInterno = res
            Return res
        End Get
    End Property

    ''' <summary>
    ''' Returns the automatic name only when it is non-empty; otherwise the stored alias is used,
    ''' even while IsAutomaticAlias is true.
    ''' </summary>
    Public Property [Alias] As String Implements IQueryColumn.Alias
        Get
            If IsAutomaticAlias AndAlso Not String.IsNullOrEmpty(NombreAutomatico()) Then
                Return NombreAutomatico()
            Else
                Return _Alias
            End If
        End Get
        Set(value As String)
            _Alias = value
            'Cuando el usuario cambia el alias, la columna deja de ser Automatica
            IsAutomaticAlias = False
        End Set
    End Property
    ''' <summary>
    ''' Built on the internal alias, so with a duplicated alias it reads like "Sales_2_Hyperlink".
    ''' </summary>
    Public ReadOnly Property HyperlinkColumnAlias As String
        Get
            Return $"{AliasInterno}_Hyperlink"
        End Get
    End Property
    ''' <summary>
    ''' Filters target the id column's alias when the business item defines an id column, and the
    ''' column's own internal alias otherwise.
    ''' </summary>
    Public ReadOnly Property AliasForFilter As String
        Get
            If HasIdDefined() Then
                Return BusinessItem.IdColumnAlias()
            Else
                Return AliasInterno
            End If
        End Get
    End Property
#End Region

#Region "Expresion"
    ''' <summary>
    ''' Wraps any expression that is not already an ExpressionFilterable, so SydadexExpression holds
    ''' only that type; assignment goes through the set-once private setter below.
    ''' </summary>
    Private Property Expression As IExpression Implements IQueryColumn.Expression
        Get
            Return SydadexExpression
        End Get
        Set(value As IExpression)
            If value Is Nothing Or TypeOf (value) Is ExpressionFilterable Then
                SydadexExpression = value
            Else
                SydadexExpression = New ExpressionFilterable(value)
            End If
        End Set
    End Property

    Private _SydadexExpression As ExpressionFilterable
    ''' <summary>
    ''' Pending renames are applied lazily here: other columns add entries to _ReferencesToReplace
    ''' when an alias they depend on changes, and the first read afterwards renames them in the
    ''' expression and clears the list.
    ''' </summary>
    Public Property SydadexExpression As ExpressionFilterable
        Get
            ' The flag makes LanzarSolicitudActualizar return early, so change notifications
            ' caused by applying the renames do not raise RequestUpdateEvent.
            _UpdatingExpression = True
            If _ReferencesToReplace.Count > 0 Then


                _SydadexExpression.Value = _SydadexExpression.Rename(_ReferencesToReplace)
                _ReferencesToReplace.Clear()

            End If
            _UpdatingExpression = False
            Return _SydadexExpression
        End Get
        Private Set(value As ExpressionFilterable)
            If _SydadexExpression IsNot Nothing Then
                Throw New Exception(Language.Literals.ExpressionAlreadyBeenSetted)
            End If
            _SydadexExpression = value
            ' Turned on only for non-calculated columns; the IsCalculated setter keeps this flag
            ' in step after construction.
            _SydadexExpression.RecalculateCatalogOnParentChanged = Not IsCalculated
            _SydadexExpression.ParentExpression = Query
            AddHandler _SydadexExpression.ExpressionChanged, AddressOf OnExpressionChanged
        End Set
    End Property

    ''' <summary>
    ''' Any change to the expression invalidates the cached values derived from it before listeners
    ''' are told to update.
    ''' </summary>
    Private Sub OnExpressionChanged(sender As SydadexExpression)
        ForgetExpressionInformation()
        NotifySomePropertiesMightHaveChanges()
    End Sub

#Region "Measure"
    ''' <summary>
    ''' Caches the measure flag computed from the expression; ForgetExpressionInformation clears it.
    ''' </summary>
    Private ReadOnly MemIsMeasure As New Memorizer(Of Boolean)

    Private _IsMeasure As Boolean = True
    ''' <summary>
    ''' The stored flag is returned for calculated columns and when the expression has no catalog;
    ''' otherwise the value comes from the expression in an engine context and is cached, so
    ''' assigning it has no effect on what is read.
    ''' </summary>
    Public Property IsMeasure As Boolean Implements IQueryColumn.IsMeasure
        Get
            If IsCalculated Then
                Return _IsMeasure
            ElseIf Expression?.Catalog Is Nothing Then
                Return _IsMeasure
            Else
                Return MemIsMeasure.GetOrAdd(Function() As Boolean
                                                 Dim context = CreateEngineContext()
                                                 Return Expression.IsMeasure(context)
                                             End Function)
            End If
        End Get
        Set(value As Boolean)
            _IsMeasure = value
            ' The change event is raised only for calculated columns that already belong to a
            ' collection.
            If IsCalculated AndAlso Columns IsNot Nothing Then
                RaiseCalculatedColumnIsMeasureChanged()
            End If
        End Set
    End Property


#End Region

    Private _IsCalculated As Boolean
    ''' <summary>
    ''' Keeps the expression's catalog recalculation flag as the inverse of this value when an
    ''' expression is present.
    ''' </summary>
    Public Property IsCalculated As Boolean Implements IQueryColumn.IsCalculated
        Get
            Return _IsCalculated
        End Get
        Set(value As Boolean)
            _IsCalculated = value
            If SydadexExpression IsNot Nothing Then SydadexExpression.RecalculateCatalogOnParentChanged = Not value
        End Set
    End Property

#End Region

#Region "Habilitada"
    Private _IsEnabled As Boolean = True
    ''' <summary>
    ''' Each assignment raises an update request, even when the value is unchanged.
    ''' </summary>
    Public Property IsEnabled As Boolean Implements IQueryColumn.IsEnabled
        Get
            Return _IsEnabled
        End Get
        Set(value As Boolean)
            _IsEnabled = value
            LanzarSolicitudActualizar(Me, EventArgs.Empty)
        End Set
    End Property
#End Region

#Region "Visible"
    Private _Visible As Boolean = True
    Public Property IsVisible As Boolean Implements IQueryColumn.IsVisible
        Get
            Return _Visible
        End Get
        Set(value As Boolean)
            _Visible = value
            RaiseColumnVisibilityChanged()
        End Set
    End Property
    ''' <summary>
    ''' Devuelve si la columna se puede usar 
    ''' (Como dimension o medida).
    ''' </summary>
    Public ReadOnly Property IsUsable As Boolean
        Get
            ' A column must be enabled and visible; in a bundled query, a column whose actual
            ' bundle type is EndGroup is also excluded.
            Return (IsEnabled AndAlso IsVisible) AndAlso (Not Query.IsBundled OrElse BundleType() <> Sydadex.Sql.BundleType.EndGroup)
        End Get
    End Property

#End Region
#Region "Representation"

#Region "Format"
    ''' <summary>
    ''' Display format string of whichever format GetCurrentFormat selects, or Nothing when that
    ''' yields no format.
    ''' </summary>
    Public ReadOnly Property StringFormat As String
        Get
            Return GetCurrentFormat()?.DisplayFormat
        End Get
    End Property

#Region "Imagen"
    ''' <summary>
    ''' The column's own format decides; the business item's format is consulted only when the
    ''' column has no format of its own.
    ''' </summary>
    Public ReadOnly Property IsImage As Boolean
        Get
            Return Format.IsImage() OrElse (Format Is Nothing AndAlso ExtensionesDeFormat.IsImage(BusinessItem()?.Format))
        End Get
    End Property
#End Region

#Region "Hyperlink"
    Public ReadOnly Property IsHyperLink As Boolean
        Get
            Return Format.IsHyperlink() OrElse (Format Is Nothing AndAlso ExtensionesDeFormat.IsHyperlink(BusinessItem()?.Format))
        End Get
    End Property
#End Region

#End Region

#Region "Color de fondo"
    Private _BackgroundColor As NamedColor = Nothing
    ''' <summary>
    ''' An explicit color wins; otherwise the business item's color is used, and Nothing when the
    ''' expression is not a business item.
    ''' </summary>
    Public Property BackgroundColor As NamedColor Implements IQueryColumn.BackgroundColor
        Get
            If _BackgroundColor IsNot Nothing Then
                Return _BackgroundColor
            ElseIf IsBusinessItem() Then
                Return BusinessItem.BackgroundColor
            Else
                Return Nothing
            End If
        End Get
        Set(value As NamedColor)
            _BackgroundColor = value
        End Set
    End Property
#End Region
#Region "FontProperties"
    Private _FontProperties As IFontProperties
    ''' <summary>
    ''' Same fallback as BackgroundColor: the column's own value, then the business item's, then
    ''' Nothing.
    ''' </summary>
    Public Property FontPropertiess As IFontProperties Implements IQueryColumn.FontPropertiess
        Get
            If _FontProperties IsNot Nothing Then
                Return _FontProperties
            ElseIf IsBusinessItem() Then
                Return BusinessItem.FontProperties
            Else
                Return Nothing
            End If
        End Get
        Set(value As IFontProperties)
            _FontProperties = value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Read only from the business item; columns without one have no conditional formatting.
    ''' </summary>
    Public ReadOnly Property ConditionalFormatting As String
        Get
            If IsBusinessItem() Then
                Return BusinessItem.ConditionalFormatting
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Auto resolves to Right for measures and Left for everything else; any other setting is
    ''' returned as is.
    ''' </summary>
    Public ReadOnly Property ActualAlignment As Alignment
        Get
            If Me.Alignment = Common.Alignment.Auto Then
                If IsMeasure Then
                    Return Common.Alignment.Right
                Else
                    Return Common.Alignment.Left
                End If
            Else
                Return Me.Alignment
            End If
        End Get
    End Property
#End Region

#Region "Hiperenlace"
    Private _ShowHyperlink As Boolean
    Public Property ShowHyperlink As Boolean Implements IQueryColumn.ShowHyperlink
        Get
            Return _ShowHyperlink
        End Get
        Set(value As Boolean)
            _ShowHyperlink = value
        End Set
    End Property
#End Region

#Region "Visualizar"


#Region "Tratar doble clic"
    ''' <summary>
    ''' Nullable so that "not set" is distinct from None; only when unset does the business item's
    ''' action, or None, apply.
    ''' </summary>
    Private _CellDoubleClickAction As CellDoubleClickAction?
    Public Property CellDoubleClickAction As CellDoubleClickAction Implements IQueryColumn.CellDoubleClickAction
        Get
            If _CellDoubleClickAction IsNot Nothing Then
                Return _CellDoubleClickAction.Value
            ElseIf IsBusinessItem Then
                Return BusinessItem.CellDoubleClickAction
            Else
                Return Common.CellDoubleClickAction.None
            End If
        End Get
        Set(value As CellDoubleClickAction)
            _CellDoubleClickAction = value
        End Set
    End Property
#End Region


#End Region

#Region "Nivel de Jerarquía"
    ''' <summary>
    ''' La columna es dimension y+fecha
    ''' </summary>
    Public ReadOnly Property IsHierarchicalDimension As Boolean
        Get
            Return IsBusinessItem AndAlso BusinessItem.IsHierarchicalDimension()
        End Get
    End Property

    Private _IsHierarchyLevel As Boolean = True
    ''' <summary>
    ''' Measures are never hierarchy levels, whatever was stored; for other columns the stored flag,
    ''' which starts as true, is returned.
    ''' </summary>
    Public Property IsHierarchyLevel As Boolean Implements IQueryColumn.IsHierarchyLevel
        Get
            If IsMeasure Then Return False
            Return _IsHierarchyLevel
        End Get
        Set(value As Boolean)
            _IsHierarchyLevel = value
        End Set
    End Property

#End Region

#Region "Selected item"
    ''' <summary>
    ''' Raised by both ChartSerieType and ChartShowOnSecondaryAxis.
    ''' </summary>
    Public Event ChartSerieTypeChanged(sender As Object, e As EventArgs)

    Private _ChartSerieType As PanelType
    Public Property ChartSerieType As PanelType Implements IQueryColumn.ChartSerieType
        Get
            Return _ChartSerieType
        End Get
        Set(value As PanelType)
            _ChartSerieType = value
            RaiseEvent ChartSerieTypeChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Private _ChartShowOnSecondaryAxis As Boolean
    Public Property ChartShowOnSecondaryAxis As Boolean Implements IQueryColumn.ChartShowOnSecondaryAxis
        Get
            Return _ChartShowOnSecondaryAxis
        End Get
        Set(value As Boolean)
            _ChartShowOnSecondaryAxis = value
            RaiseEvent ChartSerieTypeChanged(Me, EventArgs.Empty)
            ' Moving to the secondary axis also requests an update, which changing the series type
            ' does not.
            NotifySomePropertiesMightHaveChanges()
        End Set
    End Property

#End Region

#Region "Mapa"
    ''' <summary>
    ''' Only geographic dimensions have a map path; any other column returns Nothing, as
    ''' AttributoDeMapa does.
    ''' </summary>
    Public ReadOnly Property RutaDeMapa As String
        Get
            If EsDimensionGeografica() Then Return BusinessItem.MapPath
            Return Nothing
        End Get

    End Property


    Public ReadOnly Property AttributoDeMapa As String
        Get
            If EsDimensionGeografica() Then Return BusinessItem.MapAttribute
            Return Nothing
        End Get

    End Property

#End Region

#Region "Filtro"

    ''' <summary>
    ''' Only plain dimensions can filter: calculated columns and measures cannot.
    ''' </summary>
    Public ReadOnly Property AllowFiltering As Boolean
        Get
            Return Not IsCalculated AndAlso Not IsMeasure
        End Get
    End Property

    Private _IsFilteringWhenSelected As Boolean = True
    Public Property IsFilteringWhenSelected As Boolean Implements IQueryColumn.IsFilteringWhenSelected
        Get
            Return _IsFilteringWhenSelected
        End Get
        Set(value As Boolean)
            _IsFilteringWhenSelected = value
            ' The value is always stored, but an update is requested only when the panel has a
            ' selection and the column can filter, since only then does the change affect results.
            If Panel Is Nothing OrElse Not Panel.TieneSeleccion OrElse Not AllowFiltering Then Return

            NotifySomePropertiesMightHaveChanges()
        End Set
    End Property

#End Region

#Region "Calculos"

#Region "Agregacion"
    ''' <summary>
    ''' Resolution order: explicit function, then the business item's for non-calculated columns,
    ''' then Sum for measures, then None. A calculated measure left on Default therefore gives Sum,
    ''' and a calculated dimension None.
    ''' </summary>
    Public ReadOnly Property ActualAggregationFunction As AggregationTypes
        Get
            If AggregationFunction <> AggregationTypes.Default Then
                Return AggregationFunction
            ElseIf Not IsCalculated AndAlso BusinessItem IsNot Nothing Then
                Return BusinessItem.ActualAggregationFunction
            ElseIf IsMeasure Then
                Return AggregationTypes.Sum
            Else
                Return AggregationTypes.None
            End If
        End Get
    End Property
    ''' <summary>
    ''' True for non-calculated measures on Default whose expression result cannot be aggregated
    ''' directly; EvaluateTotal then totals the expression's atoms instead of the column's values.
    ''' </summary>
    Public ReadOnly Property AtomizedForAggregation As Boolean
        Get
            Return AggregationFunction = AggregationTypes.Default AndAlso Not IsCalculated AndAlso IsMeasure AndAlso Not SydadexExpression.IsResultAggregable
        End Get
    End Property
#End Region


#End Region

#Region "UsesUserBusinessItems"

    Public ReadOnly Property UsesUserBusinessItems As Boolean
        Get
            ' Both conditions must hold: the catalog has the user business items folder, and
            ' the expression uses a UserBusinessItem. SydadexSql then emits SqlString.
            Return (Catalog?.Items).EmptyIfNull.Any(Function(folder) folder.Guid = "UserBusinessItemsFolder") _
            AndAlso (SydadexExpression?.SubBusinessItems).EmptyIfNull().Any(Function(bi) bi.Is(Of UserBusinessItem))
        End Get
    End Property
#End Region

    ''' <summary>
    ''' True for any data input type other than None.
    ''' </summary>
    Public ReadOnly Property EsColumnaDataInput As Boolean
        Get
            Return DataInputType <> ColumnDataInputType.None
        End Get
    End Property

    Private _SydadexSqlForFilter As String = Nothing
    ''' <summary>
    ''' An assigned value overrides everything; otherwise the id column's SQL is used when one is
    ''' defined, and the column's own SydadexSql last.
    ''' </summary>
    Public Property SydadexSqlForFilter As String
        Get
            If _SydadexSqlForFilter IsNot Nothing Then
                Return _SydadexSqlForFilter
            ElseIf HasIdDefined() Then
                Return BusinessItem.IdColumn.SydadexSql()
            Else
                Return SydadexSql()
            End If
        End Get
        Set(value As String)
            _SydadexSqlForFilter = value
        End Set
    End Property

#End Region

#Region "Consulta"

    ''' <summary>
    ''' Nothing while the column has no query or the query has no catalog.
    ''' </summary>
    Public ReadOnly Property Catalog As ICommonCatalog
        Get
            Return Query?.Catalog
        End Get
    End Property

    ''' <summary>
    ''' Nothing while the column is not attached to a query.
    ''' </summary>
    Public Function Panel() As DataPanel
        Return Query?.Panel
    End Function
#Region "Columnas"
    Private _Columns As QueryColumnCollection
    ''' <summary>
    ''' Set only by SetParent; Nothing until the column is placed in a collection.
    ''' </summary>
    Public ReadOnly Property Columns As QueryColumnCollection
        Get
            Return _Columns
        End Get
    End Property
#End Region

#Region "Consulta"

    Protected _Query As Query
    Public ReadOnly Property Query As Query
        Get
            Return _Query
        End Get
    End Property
#End Region

#Region "Agrupar"
    Private _Bundle As BundleColumn
    ''' <summary>
    ''' Assigning a bundle raises BundleChangedEvent and may switch the query to bundled mode.
    ''' </summary>
    Public Property Bundle As BundleColumn Implements IQueryColumn.Bundle
        Get
            Return _Bundle
        End Get
        Set(value As BundleColumn)
            ' This is evaluated before the assignment, so it reflects the query before this
            ' change. The query is switched to bundled only when a bundle is assigned and the
            ' query is neither bundled nor hiding bundled columns.
            Dim mustSetBundledOnQuery = value IsNot Nothing AndAlso Query IsNot Nothing AndAlso Not Query.HasBundledColumnsHidden AndAlso Not Query.IsBundled
            _Bundle = value
            RaiseBundleChanged()
            ' Done after the event so that listeners see the new bundle before the query changes
            ' mode.
            If mustSetBundledOnQuery Then Query.IsBundled = True
        End Set
    End Property
#End Region

#End Region

#Region "Constructores"

#Region "New()"

    ''' <summary>
    ''' Leaves the query, collection and expression unset; SetParent attaches the column to a
    ''' collection later.
    ''' </summary>
    Public Sub New()

    End Sub
#End Region

#Region "New(Query) A"
    Protected Sub New(ByVal consulta As Query)
        _Query = consulta

    End Sub
#End Region

#Region "New(Query, String, ExpressionConStorage)"
    ''' <summary>
    ''' The expression is assigned before the alias: the expression setter reads IsCalculated, which
    ''' is still false here, and the alias setter clears IsAutomaticAlias, which the calling
    ''' constructors then set as they need.
    ''' </summary>
    Protected Sub New(ByVal consulta As Query, ByVal nombre As String, expr As ExpressionFilterable)
        Me.New(consulta)
        Me.SydadexExpression = expr
        [Alias] = nombre
    End Sub
#End Region

#Region "Nuevo(BusinessItem)"
    ''' <summary>Constructor que crea una columna a partir del Businessitem</summary>
    Public Sub New(ByVal consulta As Query, ByVal o As ICommonBusinessItem)
        ' The stored alias is the name with GUID, but with IsAutomaticAlias on, Alias returns the
        ' localized automatic name whenever it is non-empty.
        Me.New(consulta, o.NameWithGuid(), New ExpressionFilterable(o))
        IsAutomaticAlias = True
        IsCalculated = False
    End Sub
#End Region

#Region "New Calculada"
    ''' <summary>
    ''' Calculated columns start with an empty expression; setting IsCalculated afterwards switches
    ''' off catalog recalculation on that expression.
    ''' </summary>
    Public Sub New(ByVal consulta As Query, ByVal nombre As String)
        Me.New(consulta, nombre, New ExpressionFilterable)
        IsCalculated = True
    End Sub
#End Region

#Region "New(Query, QueryColumn)"
    Public Sub New(ByVal consulta As Query, ByVal c As QueryColumn)

        Me.New(consulta)
        ' Copies every serialized setting of the other column into this one through a serialize
        ' and deserialize round trip, after the new query is set.
        c.SydadexSerialize().SydadexDeserializeInto(Me)
    End Sub
#End Region

#Region "New Servidor"
    ''' <summary>
    ''' Builds the column from a server-side column definition, converting its format and wrapping
    ''' its expression.
    ''' </summary>
    Public Sub New(ByVal consulta As Query, ByVal c As ISydadexColumn)
        Me.New(consulta)
        [Alias] = c.Alias
        IsCalculated = c.IsCalculated
        If c.Expression IsNot Nothing Then SydadexExpression = New ExpressionFilterable(c.Expression)
        Format = c.Formato.ToFormat
        ' The alias counts as automatic only if it equals the name that would be computed; with no
        ' expression the check stops before computing a name and the flag stays false.
        IsAutomaticAlias = SydadexExpression IsNot Nothing AndAlso [Alias] = NombreAutomatico()
    End Sub
#End Region

#End Region

    ''' <summary>
    ''' Calculated columns keep their expression's catalog; others are moved to the query's current
    ''' catalog.
    ''' </summary>
    Friend Sub UpdateCatalog()
        If Not IsCalculated Then SydadexExpression.ChangeCatalog(Catalog)
    End Sub

#Region "NombreAutomatico"
    ''' <summary>
    ''' Caches the automatic name; both ForgetNombreAutomatico and ForgetExpressionInformation clear
    ''' it.
    ''' </summary>
    Private ReadOnly MemNombreAutomatico As New Memorizer(Of String)

    Public Sub ForgetNombreAutomatico()
        MemNombreAutomatico.Forget()
    End Sub

    Private Function NombreAutomatico() As String
        Return MemNombreAutomatico.GetOrAdd(Function() NombreAutomaticoParaColumna())
    End Function

    ''' <summary>
    ''' Business item expressions take the item's localized name; other expressions build a name
    ''' from the catalog, which is Nothing for calculated columns. A Nothing result becomes an empty
    ''' string, which makes Alias fall back to the stored alias.
    ''' </summary>
    Public Function NombreAutomaticoParaColumna() As String
        Dim cat = If(IsCalculated, Nothing, Catalog)
        Dim res As String = Nothing
        If SydadexExpression.IsBusinessItem Then
            res = BusinessItem.CurrentLocalizedName
        Else
            res = SydadexExpression.AutomaticNameForColumn(cat, CreateEngineContext)
        End If
        Return res.EmptyIfNull
    End Function
#End Region


#Region "SetParent"
    ''' <summary>
    ''' Establece el contexto de la columna
    ''' </summary>
    Friend Sub SetParent(cols As QueryColumnCollection)
        ' The query comes from the collection, and the expression's parent is reset to it so that
        ' expression and column stay tied to the same query.
        _Columns = cols
        _Query = cols.Query
        If SydadexExpression IsNot Nothing Then SydadexExpression.ParentExpression = Query
    End Sub
#End Region

#Region "RenombrarReferencia"

    ''' <summary>
    ''' References in the query are replaced immediately, while columns referring to the old name
    ''' only queue the rename; it takes effect when their SydadexExpression is next read.
    ''' </summary>
    Private Sub ReplaceOldReferencesToMeWhenNeeded(oldName As String, newName As String)
        Query.ReplaceReferences(oldName, newName)
        For Each c In Columns.ColumnsWithReferenceTo(oldName)
            c._ReferencesToReplace.Add(oldName, newName)
        Next
    End Sub
#End Region

#Region "Expression Dependant"

    ''' <summary>
    ''' Caches EsCompatibleCon results per filtered expression; cleared along with the other
    ''' expression-derived caches.
    ''' </summary>
    Private ReadOnly DicObjetosCompatibles As New ConcurrentDictionary(Of IExpression, Boolean)
    Public Sub ForgetExpressionInformation()

        'Eliminar funciones que dependen de la expresion
        DicObjetosCompatibles.Clear()
        ' Every cache built from the expression is cleared here, so the next read recomputes it
        ' from the current expression.
        MemNombreAutomatico.Forget()
        MemTieneOrdenacionPersonalizada.Forget()
        MemIsMeasure.Forget()
    End Sub
#End Region

#Region "SqlOrdenacion"
    Public Function HyperlinkSydadexSql() As String
        Return BusinessItem()?.Hyperlink?.SydadexSql
    End Function

    ''' <summary>
    ''' Returns the internal alias passed through Encorcheta, with " DESC" appended when descending,
    ''' for any position above zero; zero or a negative position gives an empty string.
    ''' </summary>
    Friend Function OrderBy() As String
        If OrderByPosition > 0 Then

            If IsDescending Then
                Return $"{AliasInterno.Encorcheta} DESC"
            Else
                Return AliasInterno.Encorcheta
            End If
        Else
            Return String.Empty

        End If
    End Function

#End Region

    Public Function EsDimensionGeografica() As Boolean
        ' True only for business item columns whose item is a geographic dimension.
        Return IsBusinessItem() AndAlso BusinessItem.IsGeographyDimension
    End Function

    Public Function ListadoDeCoordenadas() As IEnumerable(Of Coordinate)
        If IsBusinessItem() Then
            Return BusinessItem.ListadoDeCoordenadas
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Obtiene las columnas de la consulta con el mismo alias 
    ''' incluido el propio.De utilidad para guardar los nombres internos de forma correcta.
    ''' </summary>
    Friend Function ColumnasConAliasIguales() As List(Of QueryColumn)
        ' A detached column has no peers, so AliasInterno then uses the plain alias.
        If Columns Is Nothing Then Return New List(Of QueryColumn)
        ' The list includes this column and keeps collection order, which fixes the numbering
        ' suffixes in AliasInterno; matching is an exact, case-sensitive string comparison.
        Return (From c In Columns Where c.Alias.Equals([Alias])).ToList()
    End Function

    ''' <summary>
    ''' Precedence: the column's format, then the business item's current format, then a currency
    ''' format if the alias contains "€", a percentage format if it contains "%", and last the
    ''' expression's default string format.
    ''' </summary>
    Public Function GetCurrentFormat() As IFormat
        Dim res As IFormat
        If Format IsNot Nothing Then
            res = Format
        ElseIf IsBusinessItem() Then
            res = BusinessItem.GetCurrentFormat(CreateEngineContext)
        ElseIf [Alias].Contains("€") Then
            Return New CurrencyFormat(CInt("2"))
        ElseIf [Alias].Contains("%") Then
            Return New PercentageFormat(1)
        Else
            res = SydadexExpression.DefaultStringFormat(CreateEngineContext).ToFormat
        End If
        Return res
    End Function

    ''' <summary>
    ''' Result type of the expression, evaluated in the current engine context.
    ''' </summary>
    Public Function DataType() As Type
        Return Expression.DataType(CreateEngineContext)
    End Function

    Public Function BusinessItem() As ICommonBusinessItem
        Return SydadexExpression?.BusinessItem
    End Function

    Public Function IsBusinessItem() As Boolean
        Return BusinessItem() IsNot Nothing
    End Function
    Public Function TieneListaValores() As Boolean
        Return IsBusinessItem() AndAlso BusinessItem.HasListOfValues
    End Function

    ''' <summary>
    ''' Assumes a business item is present; callers check TieneListaValores first, as
    ''' OrdenacionPersonalizada does.
    ''' </summary>
    Public Function ListOfValues() As List(Of Object)
        Return BusinessItem.TryListOfValues()
    End Function

    Public Function HasHyperlinkFieldDefined() As Boolean
        Return IsBusinessItem() AndAlso BusinessItem.Hyperlink IsNot Nothing
    End Function

    Public Function HasIdDefined() As Boolean
        Return IsBusinessItem() AndAlso BusinessItem.IdColumn IsNot Nothing
    End Function

#Region "Sort"
    Private MemTieneOrdenacionPersonalizada As New Memorizer(Of Boolean)
    ''' <summary>
    ''' Cached until ForgetExpressionInformation runs.
    ''' </summary>
    Public Function TieneOrdenacionPersonalizada() As Boolean
        Return MemTieneOrdenacionPersonalizada.GetOrAdd(Function() OrdenacionPersonalizada() IsNot Nothing)
    End Function

    ''' <summary>
    ''' A custom order exists only when the business item has a list of values and an order by that
    ''' list; the order is the list itself.
    ''' </summary>
    Public Function OrdenacionPersonalizada() As List(Of Object)
        With SydadexExpression
            If TieneListaValores() AndAlso .BusinessItem.OrderByListaValores() IsNot Nothing Then Return ListOfValues()
        End With
        Return Nothing
    End Function

    ''' <summary>
    ''' Compares the positions of the values in the custom order: with a list of Low, Mid, High,
    ''' comparing High to Low gives 2 against 0, a positive result. Values missing from the list get
    ''' -1 and sort before all listed ones; callers should check TieneOrdenacionPersonalizada first.
    ''' </summary>
    Public Function CompararValoresDeOrdenacionPersonalizada(value1 As Object, value2 As Object) As Integer
        Dim l = OrdenacionPersonalizada()
        Return Comparer(Of Integer).Default.Compare(l.IndexOf(value1), l.IndexOf(value2))
    End Function
#End Region

#Region "Lock"
    Public Function ConsultaBloqueada()
        Return Not Query.AllowChanges
    End Function
#End Region

#Region "EsCompatibleCon"
    ''' <summary>
    ''' A query without a catalog gives False without caching. Otherwise the result is cached per
    ''' filtered expression and depends on whether the catalog has a path to it, starting from the
    ''' business item definition's variable expression, from the column's own variable expression,
    ''' or else from the expression itself.
    ''' </summary>
    Public Function EsCompatibleCon(objetoFiltrado As IExpression) As Boolean
        Dim kCatalogo = Query.Catalog
        If kCatalogo Is Nothing Then Return False
        Return DicObjetosCompatibles.GetOrAdd(objetoFiltrado, Function()
                                                                  Dim context = CreateEngineContext()
                                                                  Dim bi = BusinessItem()
                                                                  If bi?.Definition?.IsVariableName Then
                                                                      Dim exprBi = BusinessItem.Definition.VariableExpression(context)
                                                                      Return kCatalogo.ExisteCamino(exprBi, objetoFiltrado)
                                                                  End If
                                                                  If SydadexExpression.IsVariableName Then
                                                                      Dim expr = SydadexExpression.VariableExpression(context)
                                                                      Return kCatalogo.ExisteCamino(expr, objetoFiltrado)
                                                                  End If
                                                                  Return kCatalogo.ExisteCamino(SydadexExpression, objetoFiltrado)
                                                              End Function)
    End Function

    ''' <summary>
    ''' A missing business item is never compatible; otherwise its definition is checked.
    ''' </summary>
    Public Function EsCompatibleCon(bi As ICommonBusinessItem) As Boolean
        If bi Is Nothing Then Return False
        Return EsCompatibleCon(bi?.Definition)
    End Function
#End Region

    ''' <summary>
    ''' Folders and filters cannot become columns, so they are ignored; other items replace this
    ''' column in its collection.
    ''' </summary>
    Public Sub SustituirObjeto(ByVal o As ICommonBusinessItem)
        If o.EsCarpeta OrElse o.EsFiltro Then Return

        Columns.Replace(Me, o)
    End Sub


    ''' <summary>
    ''' Same filtering as SustituirObjeto, but the new column is inserted right after this one.
    ''' </summary>
    Public Overridable Sub AgregarObjeto(ByVal o As ICommonBusinessItem)

        If o.EsCarpeta OrElse o.EsFiltro Then Return

        Columns.InsertColumnaAfter(Me, o)
    End Sub


#Region "Eliminar"

#Region "Eliminar()"

    Public Sub Eliminar()

        Columns.Remove(Me)

    End Sub


#End Region

#End Region

#Region "Agregacion"

#Region "EvaluateTotal"
    ''' <summary>
    ''' Total of this column over the given rows; an empty set gives Nothing.
    ''' </summary>
    Public Function EvaluateTotal(rows As IEnumerable(Of DataRow)) As Object
        If rows.Count = 0 Then Return Nothing


        ' Calculated columns on Default recombine totals: each variable is resolved to the column
        ' with that alias, whose total is computed recursively, and the expression is evaluated on
        ' those totals. For A divided by B the result is total A over total B, not a sum of
        ' per-row ratios.
        If AggregationFunction = AggregationTypes.Default AndAlso IsCalculated Then
            Dim dic As New ExpressionDictionary
            For Each var In Expression.SqlVariables()
                Dim varToColumn = var.Desencorcheta
                Dim value = Query.GetColumnByAlias(varToColumn)?.EvaluateTotal(rows)
                dic.SetItemOrNull(varToColumn, value)
            Next


            Dim res = ExtensionesDeExpression.TryEvaluate(Expression, dic)
            If res Is Undefined.Value Then
                Return Nothing
            Else
                Return res
            End If
        ElseIf AtomizedForAggregation Then
            Dim atom = SydadexExpression.AtomizeForAggregation()
            Dim dic As New ExpressionDictionary
            For Each var In atom.Bag.Keys
                Dim value = rows.First().Table.GetColumnByName(var)?.Sum(rows)
                dic.SetItemOrNull(var, value)
            Next
            Dim res = ExtensionesDeExpression.TryEvaluate(atom.ToExpression, dic)
            If res Is Undefined.Value Then Return Nothing
            Return res
        Else


            ' Otherwise the column's own data, found in the table by internal alias, is aggregated
            ' with the resolved function; Nothing when the table has no such column.
            Dim column = rows.First().Table.GetColumnByName(AliasInterno)
            If column IsNot Nothing Then
                Return column.Aggregate(ActualAggregationFunction, rows)
            Else
                Return Nothing
            End If

        End If
    End Function

    Public Function EvaluateTotal(dt As DataTable) As Object
        Return EvaluateTotal(dt.DataRows())
    End Function
#End Region

#End Region

#Region "Evaluacion"
    ''' <summary>
    ''' Uses the dashboard's engine context when the column is attached to a panel with a dashboard,
    ''' and a fresh context otherwise.
    ''' </summary>
    Public Overridable Function CreateEngineContext() As EngineContext
        Return {Panel()?.Dashboard?.EngineContext(), New EngineContext}.FirstNotNull
    End Function
#End Region

    ''' <summary>
    ''' Non-calculated columns using user business items emit the expression's SqlString; calculated
    ''' columns are prefixed with CALCULATE and leave out GUIDs; all others use the expression's
    ''' SydadexSql.
    ''' </summary>
    Public Function SydadexSql() As String
        If Not IsCalculated AndAlso UsesUserBusinessItems Then
            Return SydadexExpression.SqlString
        ElseIf IsCalculated Then
            Return "CALCULATE " + SydadexExpression.SydadexSqlWithoutGuids()
        Else
            Return SydadexExpression.SydadexSql
        End If
    End Function


#Region "Eventos"

#Region "ColumnaOrdenada"
    Public Event ColumnaOrdenada As EventHandler
    Public Sub RaiseColumnaOrdenada()
        RaiseEvent ColumnaOrdenada(Me, EventArgs.Empty)
    End Sub
#End Region

#Region "VisibilityChanged"
    Public Event VisibilityChanged As EventHandler
    Public Sub RaiseColumnVisibilityChanged()
        RaiseEvent VisibilityChanged(Me, EventArgs.Empty)
    End Sub
#End Region

#Region "CalculatedColumnIsMeasureChanged"
    Public Event CalculatedColumnIsMeasureChanged As EventHandler
    Public Sub RaiseCalculatedColumnIsMeasureChanged()
        RaiseEvent CalculatedColumnIsMeasureChanged(Me, EventArgs.Empty)
    End Sub

#End Region

    Public Event RequestUpdateEvent As EventHandler Implements IActualizador.RequestUpdateEvent
    ''' <summary>
    ''' Set only while SydadexExpression applies queued renames; while it is true, update requests
    ''' are dropped.
    ''' </summary>
    Private _UpdatingExpression As Boolean
    ''' <summary>
    ''' Friend so that other columns can queue renames here when an alias they refer to changes.
    ''' </summary>
    Friend _ReferencesToReplace As New StringDictionary(Of String)
    ''' <summary>
    ''' Every update request goes through here so that the rename guard applies to all of them.
    ''' </summary>
    Protected Sub LanzarSolicitudActualizar(sender As Object, e As EventArgs)
        If _UpdatingExpression Then Return
        RaiseEvent RequestUpdateEvent(sender, e)
    End Sub

#Region "BundleChangedEvent"
    Public Event BundleChangedEvent As EventHandler
    Private Sub RaiseBundleChanged()
        RaiseEvent BundleChangedEvent(Me, EventArgs.Empty)
    End Sub
#End Region

    Private Sub NotifySomePropertiesMightHaveChanges(sender As Object, e As EventArgs)
        LanzarSolicitudActualizar(sender, e)
    End Sub

    Public Sub NotifySomePropertiesMightHaveChanges()
        NotifySomePropertiesMightHaveChanges(Me, EventArgs.Empty)
    End Sub

#End Region


    ''' <summary>
    ''' Nothing when the query hides no bundled columns; otherwise the explicit bundle, or a default
    ''' one created fresh on each call.
    ''' </summary>
    Public Function ActualBundle() As BundleColumn
        If Not Query.HasBundledColumnsHidden Then Return Nothing
        If Bundle IsNot Nothing Then Return Bundle
        Return CalculateDefaultBundle()
    End Function

    ''' <summary>
    ''' Calculated columns whose SQL text contains "OVER" start a group; other calculated columns
    ''' and all measures become summed values; non-calculated dimensions start a group.
    ''' </summary>
    Public Function CalculateDefaultBundle() As BundleColumn
        If IsCalculated Then
            If Expression.SqlString.ToString.Contains("OVER") Then
                Return New BundleColumn() With {.BundleType = Sydadex.Sql.BundleType.StartGroup}
            Else
                Return New BundleColumn() With {.BundleType = Sydadex.Sql.BundleType.Value, .AggregationFunction = Common.AggregationFunction.Sum}
            End If
        Else
            If IsMeasure Then
                Return New BundleColumn() With {.BundleType = Sydadex.Sql.BundleType.Value, .AggregationFunction = Common.AggregationFunction.Sum}
            Else
                Return New BundleColumn() With {.BundleType = Sydadex.Sql.BundleType.StartGroup}
            End If
        End If

    End Function

    ''' <summary>
    ''' Nothing whenever ActualBundle is Nothing.
    ''' </summary>
    Public Function BundleType() As BundleType?
        Return ActualBundle()?.BundleType
    End Function

    ''' <summary>
    ''' Sum is used as the aggregation when none is given.
    ''' </summary>
    Public Sub SetBundleType(newBundleType As BundleType)
        SetBundleType(newBundleType, Common.AggregationFunction.Sum)
    End Sub

    ''' <summary>
    ''' None removes the bundle; an existing bundle is updated in place, so only a new bundle goes
    ''' through the Bundle setter and its query switch.
    ''' </summary>
    Public Sub SetBundleType(newBundleType As BundleType, aggregation As AggregationFunction)
        If newBundleType = Sydadex.Sql.BundleType.None Then
            Bundle = Nothing
        ElseIf Bundle Is Nothing Then
            Bundle = New BundleColumn() With {.BundleType = newBundleType, .AggregationFunction = aggregation}
        Else
            Bundle.BundleType = newBundleType
            Bundle.AggregationFunction = aggregation
        End If
        ' EndGroup columns are hidden and any other type shows the column; the IsVisible setter
        ' raises VisibilityChanged.
        IsVisible = newBundleType <> Sydadex.Sql.BundleType.EndGroup
        RaiseBundleChanged()
    End Sub


#Region "Nombres anteriores"

    ''' <summary>
    ''' Old names of the column settings, still read and set by the report designer; never
    ''' serialized (the settings are written under their own names).
    ''' </summary>
    <NoSerialize>
    Public Property EsIndicador As Boolean
        Get
            Return IsMeasure
        End Get
        Set(value As Boolean)
            IsMeasure = value
        End Set
    End Property

    <NoSerialize>
    Public Property EsCalculoFinal As Boolean
        Get
            Return IsCalculated
        End Get
        Set(value As Boolean)
            IsCalculated = value
        End Set
    End Property

    <NoSerialize>
    Public Property AutomaticAlias As Boolean
        Get
            Return IsAutomaticAlias
        End Get
        Set(value As Boolean)
            IsAutomaticAlias = value
        End Set
    End Property

    Public ReadOnly Property CronoExpression As ExpressionFilterable
        Get
            Return SydadexExpression
        End Get
    End Property

    <NoSerialize>
    Public Property Orden As Integer
        Get
            Return Order
        End Get
        Set(value As Integer)
            Order = value
        End Set
    End Property

    <NoSerialize>
    Public Property ModoOrden As OrderMode
        Get
            Return OrderMode
        End Get
        Set(value As OrderMode)
            OrderMode = value
        End Set
    End Property

    <NoSerialize>
    Public Property Visible As Boolean
        Get
            Return IsVisible
        End Get
        Set(value As Boolean)
            IsVisible = value
        End Set
    End Property

    <NoSerialize>
    Public Property FontProperties As IFontProperties
        Get
            Return FontPropertiess
        End Get
        Set(value As IFontProperties)
            FontPropertiess = value
        End Set
    End Property

    ''' <summary>
    ''' The query of the column's values list (DataInputValuesSql) under its old name, which gives its T-SQL.
    ''' </summary>
    Public ReadOnly Property ValuesSql As ICronoConsulta
        Get
            ' TryCast gives Nothing when the values query is not an ICronoConsulta.
            Return TryCast(DataInputValuesSql, ICronoConsulta)
        End Get
    End Property

#End Region

End Class
