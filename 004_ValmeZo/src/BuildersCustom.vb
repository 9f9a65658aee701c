' Builds Sydadex SQL text from in-memory descriptions: BuilderColumn renders one value paired with
' a column name, BuilderPredicate holds one condition as text, and QueryBuilder gathers columns,
' predicates, a top filter and ordering. Callers fill QueryBuilder through its Add methods and
' then read SydadexSql, which assembles the SELECT, FROM DATABASE, WHERE and ORDER BY sections in
' that order. Column and query text is only assembled when a SydadexSql property is read, so
' changes made to the lists before that show up in the output.
Imports Sydadex.Sql

Public Class BuilderColumn

    Public Sub New()

    End Sub

    Public Property Name As String
    Public Property Value As Object
    Public Property IsKey As Boolean

    ''' <summary>
    ''' Produces the serialized value, a space, then the column name, with "#" put in front of the
    ''' name of key columns. Reading it has a side effect: a Nothing Value is replaced by
    ''' DBNull.Value and stays that way afterwards.
    ''' </summary>
    Public ReadOnly Property SydadexSql As String
        Get
            If Me.Value Is Nothing Then
                Me.Value = DBNull.Value
            End If
            Dim str As String = Name.EncorchetaSiToca()
            If IsKey Then str = "#" + str
            Return $"{ExtensionesDeObject_Sql.SydadexSerialize(Me.Value)} {str}"
        End Get
    End Property

End Class

Public Class BuilderPredicate

    Public Property SydadexSql As String
    Public Sub New(sydadexSql As String)
        Me.SydadexSql = sydadexSql
    End Sub

    ''' <summary>
    ''' The expression is rendered once, here, and only the resulting text is kept, so later changes
    ''' to that expression object do not reach the predicate.
    ''' </summary>
    Public Sub New(expr As IExpression)
        Me.SydadexSql = expr.SydadexSql()
    End Sub

End Class

Public Class QueryBuilder

    ''' <summary>
    ''' When True, SydadexSql writes Catalog.Name after FROM DATABASE, so Catalog must be set; when
    ''' False the bare FROM DATABASE line is written.
    ''' </summary>
    Public Property IncludeDatabaseName As Boolean = False

    Public Property TopFilter As TopFilter

    Public Sub New()

    End Sub


    Public Sub New(cat As ICatalog)
        Me.Catalog = cat
    End Sub

    Public Property Catalog As ICommonCatalog

    Public Property Columns As New List(Of SydadexSqlColumn)

    Public Sub AddColumn(name As String, sydadexSql As String, Optional isCalculate As Boolean = False)
        Columns.Add(New SydadexSqlColumn(name, sydadexSql, isCalculate))
    End Sub
    Public Sub AddColumn(name As String, expr As IExpression)
        Columns.Add(New SydadexSqlColumn(name, expr))
    End Sub

    Public Class SydadexSqlColumn

        Public Property AliasName As String
        Public Property Expresion As String

        Public Property IsCalculate As Boolean

        Public Sub New(name As String, expr As IExpression, Optional isCalculate As Boolean = False)
            Me.AliasName = name
            ' A Nothing expression leaves Expresion as Nothing. The column's SydadexSql then
            ' renders it as NULL.
            Me.Expresion = expr?.SydadexSql
            Me.IsCalculate = isCalculate
        End Sub

        Public Sub New(name As String, expr As String, Optional isCalculate As Boolean = False)
            Me.AliasName = name
            Me.Expresion = expr
            Me.IsCalculate = isCalculate
        End Sub

        ''' <summary>
        ''' Yields an optional CALCULATE prefix, then the expression, then an AS clause only when
        ''' AliasName is set; for example a calculated column with expression X and alias Total
        ''' gives "CALCULATE X AS " followed by Total as returned by EncorchetaAliasSiToca.
        ''' </summary>
        Public ReadOnly Property SydadexSql As String
            Get
                Dim str As New System.Text.StringBuilder
                If Me.IsCalculate Then
                    str.Append("CALCULATE ")
                End If
                str.Append(Me.Expresion.IfIsNull("NULL"))
                If Me.AliasName IsNot Nothing Then
                    str.Append(" AS " + Me.AliasName.EncorchetaAliasSiToca())
                End If
                Return str.ToString
            End Get
        End Property

    End Class

    Public Property Predicates As New List(Of BuilderPredicate)
    Public Sub AddPredicate(expr As IExpression)
        AddPredicate(New BuilderPredicate(expr))
    End Sub

    Public Sub AddPredicate(predicate As BuilderPredicate)
        Predicates.Add(predicate)
    End Sub

    Public Sub AddPredicate(expr As String)
        AddPredicate(New BuilderPredicate(expr))
    End Sub

    ''' <summary>
    ''' Each expression goes through the single-expression overload, so each is turned into text at
    ''' the moment it is added.
    ''' </summary>
    Public Sub AddPredicates(exprs As IEnumerable(Of IExpression))
        For Each expr As IExpression In exprs
            AddPredicate(expr)
        Next
    End Sub

    Public Property OrderBy As New List(Of KeyValuePair(Of String, Boolean))

    Public Sub AddOrderBy(name As String, Optional isDescending As Boolean = False)
        OrderBy.Add(New KeyValuePair(Of String, Boolean)(name, isDescending))
    End Sub

    Public Property IsSelectAll As Boolean

    Public ReadOnly Property SydadexSql As String
        Get
            ' With no columns there is nothing to select, so the whole query is Nothing rather
            ' than a partial statement.
            If Me.Columns.IsNullOrEmpty Then
                Return Nothing
            End If
            Dim str As New System.Text.StringBuilder

            ' A Nothing TopFilter makes this condition Nothing, which If treats as False, so the
            ' plain SELECT branch runs.
            If Me.TopFilter?.IsEnabled Then
                str.Append("SELECT " + Me.TopFilter.SydadexSql().NoTranslate())
            Else
                str.Append("SELECT")
            End If

            If Me.IsSelectAll Then str.Append(" ALL")
            str.AppendLine()

            Dim allColumns As IEnumerable(Of SydadexSqlColumn) = Me.Columns
            Dim projected = allColumns.Select(Function(c) New With {.c = c, .csql = c.SydadexSql})
            Dim cols As IEnumerable(Of String) = projected.Select(Function(a) a.csql)
            str.AppendLine(cols.JoinCommaLines.Tabulado())

            If Me.IncludeDatabaseName Then str.AppendLine($"FROM DATABASE {Me.Catalog.Name.AddBrackets()}".NoTranslate())
            If Not Me.IncludeDatabaseName Then str.AppendLine("FROM DATABASE")

            ' Predicates with the same text are written once, and the WHERE section is left out
            ' entirely when no text remains.
            Dim preds = Me.Predicates.EmptyIfNull.Select(Function(p) New With {Key .p = p, .s = p.SydadexSql}).Select(Function(a) a.s).SkipNulls.Distinct()

            If Not preds.IsNullOrEmpty Then
                str.AppendLine("WHERE")
                str.AppendLine(preds.JoinANDLines.Tabulado)
            End If

            If Not Me.OrderBy.IsNullOrEmpty Then
                str.AppendLine("ORDER BY")
                ' The pair's Boolean chooses descending order; AddOrderBy("Fecha", True) gives
                ' "[Fecha] DESC", while the default gives "[Fecha]".
                Dim ol = Me.OrderBy.Select(Function(p) If(p.Value, $"[{p.Key}] DESC", $"[{p.Key}]"))
                str.AppendLine(ol.JoinCommaLines.Tabulado)
            End If

            Return str.ToString
        End Get
    End Property

End Class
