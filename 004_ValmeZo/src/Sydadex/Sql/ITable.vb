Namespace Global.Sydadex.Sql
    Public Interface ITable
        Inherits ICatalogChild

        Property TableName As String
        Property TableAlias As String
        Property Subquery As ISydadexConsulta
        Property TableColumns As IEnumerable(Of ITableColumn)
        ''' <summary>
        ''' PkColumns and OrderColumns hold column names as text, not ITableColumn references.
        ''' </summary>
        Property PkColumns As IEnumerable(Of String)
        Property OrderColumns As IEnumerable(Of String)
        Property AdditionalTables As IEnumerable(Of String)
        Property WhereClause As IExpression
        Property SecurityJoin As IJoin
        ''' <summary>
        ''' IsTimeTable is paired with YearColumn, QuarterColumn and MonthColumn, which are plain
        ''' column names given as text rather than ITableColumn objects.
        ''' </summary>
        Property IsTimeTable As Boolean
        Property YearColumn As String
        Property QuarterColumn As String
        Property MonthColumn As String
        Property RowsCount As Integer
        Property Materialize As Boolean
        Property Diagram As IDiagram
    End Interface
End Namespace
