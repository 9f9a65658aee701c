' Declares one query column: its alias and expression, formatting, ordering, aggregation, chart,
' data input and hierarchy settings. Many members declare a Sql.DefaultValue, and several also
' carry Sql.DontSerializeDefaultValue. Alias and IsAutomaticAlias carry SerializationOrder 1 and
' 2.
#Region "VIEW COLUMN"

<Sql.SDL("QUERY COLUMN", Sql.SerializationModes.Economy)>
<Sql.DontSerializeDefaultValue>
Public Interface IQueryColumn

    Property IsKey As Boolean

    <Sql.SerializationOrder(1)>
    Property [Alias] As String
    ''' <summary>
    ''' IsAutomaticAlias declares True as its default and comes right after Alias in serialization
    ''' order.
    ''' </summary>
    <Sql.SerializationOrder(2)> <Sql.DefaultValue(True)> Property IsAutomaticAlias As Boolean
    Property Expression As Sql.IExpression
    Property Format As IFormat

    Property IsCalculated As Boolean
    ''' <summary>
    ''' IsMeasure declares True as its default and carries DontSerializeDefaultValue.
    ''' </summary>
    <Sql.DefaultValue(True)>
    <Sql.DontSerializeDefaultValue> Property IsMeasure As Boolean

    Property BackgroundColor As NamedColor
    Property FontPropertiess As IFontProperties
    <Sql.DefaultValue(True)>
    Property IsVisible As Boolean
    <Sql.DefaultValue(True)>
    Property IsEnabled As Boolean
    ''' <summary>
    ''' Ordering is spread over four members: OrderByPosition, IsDescending, Order and OrderMode.
    ''' Order declares -1 as its default and OrderMode declares None, while OrderByPosition and
    ''' IsDescending declare no default.
    ''' </summary>
    Property OrderByPosition As Integer
    Property IsDescending As Boolean
    <Sql.DefaultValue(-1)> Property Order As Integer
    <Sql.DefaultValue(Common.OrderMode.None)> Property OrderMode As OrderMode

    <Sql.DefaultValue(Common.CellDoubleClickAction.None)>
    <Sql.DontSerializeDefaultValue> Property CellDoubleClickAction As CellDoubleClickAction
    Property ShowHyperlink As Boolean

    <Sql.DefaultValue(AggregationTypes.Default)>
    <Sql.DontSerializeDefaultValue> Property AggregationFunction As AggregationTypes

    'Gráficos
    <Sql.DefaultValue(True)> Property IsFilteringWhenSelected As Boolean

    ''' <summary>
    ''' The declared default is Undefined, from the same PanelType enumeration that IPanel.Type
    ''' uses.
    ''' </summary>
    <Sql.DefaultValue(PanelType.Undefined)>
    Property ChartSerieType As PanelType
    Property ChartShowOnSecondaryAxis As Boolean

    'DATA INPUT
    Property DataInputValuesSql As Sql.ISydadexConsulta
    <Sql.DefaultValue(ColumnDataInputType.None)> Property DataInputType As ColumnDataInputType

    'JERARQUÍAS
    <Sql.DontSerializeDefaultValue> Property IsHierarchyLevel As Boolean

    <Sql.DontSerializeDefaultValue> <Sql.DefaultValue(Common.Alignment.Auto)> Property Alignment As Common.Alignment

    ''' <summary>
    ''' Bundle declares Nothing as its default and also carries DontSerializeDefaultValue.
    ''' </summary>
    <Sql.DefaultValue(Nothing)>
    <Sql.DontSerializeDefaultValue> Property Bundle As BundleColumn
End Interface

#End Region
