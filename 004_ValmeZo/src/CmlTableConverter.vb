' Renders a `table` element. The column definitions come from the children of a sole table-row
' child, or otherwise from the table's own children. Data comes from the Data attribute, or
' failing that from a query built from the element against the engine's first catalog. Without
' data the table renders its children as ordinary content. With data it checks the columns, drops
' those whose IsVisible is false, and writes a header. It then pushes each DataTable row onto the
' engine and renders a row of cells. GetHead runs before any row, so every column converter
' already holds its header cell when numeric cells try to right-align it.
Imports Sydadex.Sql

<NonTranslatableDescription("TABLE")>
Public Class CmlTableConverter
    Inherits CmlConverter

    Public Property Data As Sql.IExpression(Of DataTable)

    Public Sub New(element As ICmlElement)
        MyBase.New(element)

        If Me.Element.Attributes.ContainsKey("Data") Then Data = CType(GetType(Sql.IExpression(Of DataTable)).CreateFrom(Me.Element.Attributes("Data"), Nothing), Sql.IExpression(Of DataTable))
    End Sub
    Public Overrides Function Evaluate(engine As EngineContext) As IEnumerable(Of XNode)
        Dim table = <table/>
        Dim tableRow = TableRowConverter(engine)
        ' FirstNotNull picks the row converter when present and otherwise the table itself. For
        ' example, a table containing a row with three columns yields those three columns.
        Dim tableColumns As IEnumerable(Of ICmlElement) = {tableRow, Me}.FirstNotNull(Of CmlConverter)().Childs().ToList()
        Dim dt = DataTable(tableColumns, engine)

        If dt Is Nothing Then
            AddAttributes(table, engine)
            AddChilds(table, engine)
        Else
            AddAttributes(table, engine)
            ' When no columns are declared, one column is generated per DataColumn, in the
            ' DataTable's column order.
            If tableColumns.IsNullOrEmpty Then
                tableColumns = GetColumnsFromDataTable(dt).ToList()
            Else
                For Each c In tableColumns
                    ' Column types are checked only when data exists, and any child that is not a
                    ' "table column" aborts rendering.
                    If Not c.Is("table column") Then Throw New SydadexException(Language.Literals.TableContentIsNotTableColumnExceptionMessage)
                Next
            End If
            Dim visibleCriteria = "IsVisible"
            ' A column without IsVisible is kept, while one whose IsVisible evaluates false is
            ' dropped from both the header and every row.
            tableColumns = tableColumns.Where(Function(e) Not e.HasAttribute(visibleCriteria) OrElse CBool(e.GetAttribute(visibleCriteria).Evaluate(engine))).ToList()

            table.AddElement(Me.GetHead(tableColumns, engine))

            For Each row In dt.Rows
                ' The row is made current on the engine only while its cells are evaluated.
                engine.StackRowAndExecute(row, Sub()
                                                   table.AddElement(Me.GetRow(tableRow, tableColumns, engine))
                                               End Sub)
            Next
        End If

        Return {table}
    End Function

    Private Function DataTable(columns As IEnumerable(Of ICmlElement), engine As EngineContext) As DataTable
        Dim dt = Data?.Evaluate(engine)
        Dim databaseCatalog = engine?.FirstCatalog()

        ' The query is used only when Data is absent or evaluates to Nothing, a catalog exists,
        ' and the element qualifies as a query element.
        If dt Is Nothing AndAlso databaseCatalog IsNot Nothing AndAlso QueryElement.IsQueryElement(Element) Then
            Dim query = New QueryElement(Element, columns, databaseCatalog)
            Dim [select] = query.SydadexSqlSelect(engine)
            ' The generated select is wrapped in parentheses, parsed as an expression, and the
            ' result is cast to a DataTable.
            dt = CType($"({[select]})".ToExpression(databaseCatalog).Evaluate(engine), DataTable)
        End If
        Return dt
    End Function

    Private Function GetHead(tableColumns As IEnumerable(Of ICmlElement), engine As EngineContext) As XElement
        Dim head = <thead></thead>

        ' DirectCast throws if a column element does not resolve to a CmlTableColumnConverter.
        Dim columnElements = tableColumns.Select(Function(tc) DirectCast(GetConverter(tc, engine), CmlTableColumnConverter)).ToList()
        Dim tr = head.AddElement(<tr/>)
        For Each c In columnElements
            Dim headerValue As String = c.Header?.Evaluate(engine)
            Dim th = tr.AddElement(<th/>)
            c.THead = th
            ' A th is emitted even without a header, which keeps the header cells aligned with the
            ' row cells.
            If headerValue IsNot Nothing Then
                th.Value = headerValue
            End If
            If c.HeaderClass IsNot Nothing Then
                Dim value = c.HeaderClass.Evaluate(engine)
                th.AddClass(value)
            End If
        Next

        Return head
    End Function

    Private Function GetRow(rowConverter As CmlTableRowConverter, tableColumns As IEnumerable(Of ICmlElement), engine As EngineContext) As XElement
        Dim row As XElement
        If rowConverter Is Nothing Then
            row = <tr></tr>
        Else
            ' The row converter must yield exactly one node, because Single throws otherwise, and
            ' the cells are appended to that tr.
            row = rowConverter.Evaluate(engine).Single()
        End If
        row.Add(Evaluate(tableColumns, engine).ToList())
        Return row
    End Function

    Private Function TableRowConverter(engine As EngineContext) As CmlTableRowConverter
        Dim result As CmlTableRowConverter
        ' A row template applies only when it is the table's sole child and is a "table row".
        If Me.Childs().Count = 1 AndAlso Me.Childs().Single().Is("table row") Then
            result = GetConverter(Me.Childs().Single(), engine)
        Else
            result = Nothing
        End If
        Return result
    End Function

    Friend Function UseDataTableAttributes() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Columns are yielded lazily, and the caller materializes them with ToList.
    ''' </summary>
    Private Shared Iterator Function GetColumnsFromDataTable(dt As DataTable) As IEnumerable(Of ICmlElement)
        For Each DC As DataColumn In dt.Columns
            Yield CmlElement.NewTableColumn(DC)
        Next
    End Function
End Class
