' Extension methods that turn Sydadex queries into SQL text or run them against an engine context
' into a DataTable. The Execute overloads chain down to one that wraps an IStatement in an
' ExecuteQueryAction; the others resolve data sources, substitute variables, or split columns into
' measures and dimensions.
Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Public Module ExtensionesDeSydadexConsulta

    <Extension> Public Function ToSql(Query As ISydadexConsulta) As String

        ' A query that cannot be converted yields Nothing instead of throwing; Single then
        ' requires the transpile to give exactly one statement.
        Dim ins = Query.SydadexSql.TryToInstruction

        If ins Is Nothing Then
            Return Nothing
        End If
        Return ins.Transpile(Nothing).Single
    End Function

    <Extension> Public Function Execute(Query As ISydadexConsulta, ds As IDataSource) As DataTable
        Return Execute(Query, ds.EngineContext())
    End Function

    <Extension> Public Function Execute(Query As IQueryStatement, engine As EngineContext) As DataTable
        ' Anything that is not an IStatement is cast to ISydadexConsulta, so a query that is
        ' neither throws InvalidCastException.
        If TypeOf (Query) Is IStatement Then
            Return Execute(CType(Query, IStatement), engine)
        Else
            Return Execute(CType(Query, ISydadexConsulta), engine)
        End If
    End Function

    <Extension> Public Function ExecuteReturningAllRows(Query As IQueryStatement, engine As EngineContext) As DataTable
        ' There is no ISydadexConsulta branch here: Query must itself be an IStatement, and the
        ' row limit is switched off.
        Return Execute(CType(Query, IStatement), engine, True)
    End Function

    <Extension> Public Function Execute(Query As ISydadexConsulta, engine As EngineContext) As DataTable
        Return Execute(Query.ToInstruction(), engine)
    End Function

    <Extension> Public Function Execute(query As IStatement, engine As EngineContext, Optional ignoreMaxRowsLimit As Boolean = False) As DataTable
        Return New ExecuteQueryAction(query) With {.IgnoreMaxRowsLimit = ignoreMaxRowsLimit}.GetData(engine)
    End Function

    <Extension> Public Function ToExpressionDictionary(query As ISydadexConsulta, engine As EngineContext) As ExpressionDictionary

        If query Is Nothing Then
            Return Nothing
        End If

        Dim dt = Execute(query, engine)

        ' With no rows, a detached blank row from NewRow is used, so the dictionary still carries
        ' every column with its default value.
        Dim dr = If(dt.Rows.Count > 0, dt.Rows(0), dt.NewRow)

        Return dr.ToExpressionDictionary

    End Function

    <Extension()>
    Public Function ActualConnection(query As ISydadexConsulta, engine As ISharedContext) As IDataSource

        If query Is Nothing Then
            Return Nothing
        End If

        ' A catalog attached to the query wins. Otherwise a catalog query is resolved by name,
        ' giving Nothing when no catalog matches, and any other query uses the engine's
        ' connection.
        If query.Catalog IsNot Nothing Then
            Return query.Catalog.DataSource
        End If

        If IsCatalogQuery(query) Then
            If query.Catalog IsNot Nothing Then
                Return query.Catalog.DataSource
            End If
            Dim catalogName = query.CatalogName
            Return engine.GetCatalogByName(catalogName)?.DataSource
        End If

        Return engine.Connection

    End Function


    <Extension>
    Public Function ApplyVariables(query As ISydadexConsulta, dic As StringDictionary(Of Object), Optional dialect As SqlDialect = SqlDialect.NotDefined) As String
        Dim lista As New List(Of ISqlVariable)
        For Each kvp In dic
            ' Each value becomes an expression wrapped as a named variable, and the list overload
            ' applies them with the dialect as given.
            Dim expr = SydadexConvert.CreateExpression(kvp.Value)
            lista.Add(New SqlVariable(kvp.Key, expr))
        Next
        Return query.ApplyVariables(lista, dialect)
    End Function

    <Extension>
    Public Function MeasureColumns(query As ISydadexConsulta) As IEnumerable(Of ISydadexColumn)
        ' Measures and dimensions split on IsMeasure, so every column lands in exactly one; both
        ' results are lazy and re-filter Columns on each enumeration.
        Return query.Columns.Where(Function(col) col.Expression.IsMeasure)
    End Function

    <Extension>
    Public Function DimensionsColumns(query As ISydadexConsulta) As IEnumerable(Of ISydadexColumn)
        Return query.Columns.Where(Function(col) Not col.Expression.IsMeasure)
    End Function

End Module
