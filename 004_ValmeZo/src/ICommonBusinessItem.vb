Imports Sydadex.Sql

''' <summary>
''' Business item with its presentation and documentation settings.
''' </summary>
<SDL("BUSINESS ITEM")>
Public Interface ICommonBusinessItem
    Inherits IBusinessItem, IDocumentableTreeItemContainer

    Property Description As String
    Property ObjectNature As ObjectNature
    ''' <summary>
    ''' Nullable, so besides True and False it can stay unset.
    ''' </summary>
    Property LovEnabled As Boolean?
    Property BackgroundColor As NamedColor
    Property FontProperties As IFontProperties
    Property AggregationFunction As AggregationTypes
    ''' <summary>
    ''' A .NET Type, unlike the SQL type text an ITableColumn's DataType holds.
    ''' </summary>
    Property DataType As Type
    Property CellDoubleClickAction As CellDoubleClickAction
    Property UrlDocumentation As String
    ''' <summary>
    ''' Expressions rather than plain names, as is IdParentColumn below.
    ''' </summary>
    Property IdColumn As IExpression
    Property IdParentColumn As IExpression
    Property ForbiddenTables As IEnumerable(Of String)
End Interface
