' Turns a table or chart element into the text of a Sydadex SQL SELECT. The constructor keeps only
' the child elements that qualify as query columns and the optional filter. SydadexSqlSelect
' writes the column definitions and a FROM DATABASE clause naming the catalog. It adds a WHERE
' clause built from the filter and the engine's predicate stack, and an ORDER BY clause from the
' columns marked for ordering.
Imports System.Text
Imports Sydadex.Sql

Public Class QueryElement
    Public ReadOnly Catalog As ICatalog
    Public ReadOnly Columns As List(Of QueryColumnElement)
    Public ReadOnly OrderByColumns As List(Of QueryColumnElement)
    Public Property FilterExpression As IExpression

    Public Sub New(element As ICmlElement, columns As IEnumerable(Of ICmlElement), cat As ICatalog)
        Catalog = cat
        Me.Columns = columns.Where(Function(e) QueryColumnElement.IsQueryColumnElement(e)).Select(Function(e) New QueryColumnElement(e, Catalog)).ToList()
        ' OrderBy is a stable sort, so columns with equal positions keep their document order.
        Me.OrderByColumns = Me.Columns.Where(Function(c) c.IsOrderByColumn).OrderBy(Function(c) c.OrderByPosition).ToList()
        If element.HasAttribute("FilterExpression") Then
            FilterExpression = element.GetAttribute("FilterExpression")
        End If
    End Sub

    Public Shared Function IsQueryElement(element As ICmlElement) As Boolean
        Return element.Is("table") Or element.Is("chart")
    End Function

    Public Function SydadexSqlSelect(engine As EngineContext) As String
        Dim builder As New StringBuilder

        builder.AppendLine("SELECT")
        Dim clmns = Me.Columns.Select(Function(c) c.ColumnDefinition)
        builder.AppendLine(clmns.JoinCommaLines.Tabulado())
        builder.AppendLine($"FROM DATABASE [{Catalog.Name}]")
        Dim predicateElements = PredicateExpressions(engine)
        ' WHERE is emitted only when a filter or at least one stacked predicate exists, and the
        ' predicates are joined with AND.
        If predicateElements.IsNotEmpty Then
            builder.AppendLine("WHERE")
            builder.AppendLine(predicateElements.JoinANDLines.Tabulado)
        End If
        ' ORDER BY appears only when some column is marked for ordering.
        If OrderByColumns.Count > 0 Then
            builder.AppendLine("ORDER BY")
            builder.AppendLine(OrderByColumns.Select(Function(c) c.OrderDefinition).JoinCommaLines.Tabulado())
        End If

        Return builder.ToString
    End Function

    Public Function PredicateExpressions(engine As EngineContext) As IEnumerable(Of String)
        ' The element's own filter comes first, followed by each predicate on the engine stack.
        ' SkipNulls removes the filter when none was set.
        Return {FilterExpression}.SkipNulls().Concat(engine.PredicateExpressionStack).Select(Function(i) i.SydadexSql).ToList
    End Function


End Class
