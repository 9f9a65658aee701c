Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Partial Public Module ExtensionesDeSydadexConsulta

    ''' <summary>
    ''' The query as a statement: a parsed query is one already, any other is parsed from its text.
    ''' </summary>
    <Extension>
    Public Function ToInstruction(query As ISydadexConsulta) As IStatement
        If query Is Nothing Then Return Nothing
        If TypeOf query Is IStatement Then Return CType(query, IStatement)
        Return query.SydadexSql.ToInstruction()
    End Function

    ''' <summary>
    ''' The target SQL of the query.
    ''' </summary>
    <Extension>
    Public Function Transpile(query As ISydadexConsulta, context As Object) As IEnumerable(Of String)
        ' A query over a catalog is turned into SQL by the catalog itself.
        If query.IsCatalogQuery Then Return {query.TranspileCatalogQuery(query.ResolveCatalog(context))}
        Return query.ToInstruction.Transpile(context)
    End Function

    ''' <summary>
    ''' True when the query reads a catalog (FROM DATABASE name) rather than plain tables.
    ''' </summary>
    <Extension>
    Public Function IsCatalogQuery(query As ISydadexConsulta) As Boolean
        Return query IsNot Nothing AndAlso (query.Catalog IsNot Nothing OrElse Not String.IsNullOrEmpty(query.CatalogName))
    End Function

    ''' <summary>
    ''' The target SQL of the query made to return its columns and no row (TOP 0 on its main
    ''' SELECT), to read the schema of its result.
    ''' </summary>
    <Extension>
    Public Function SchemaQuery(query As ISydadexConsulta, engine As ISharedContext) As String
        Return WithoutRows(query.Transpile(engine).Last)
    End Function

    <Extension>
    Public Function SchemaQuery(query As IQueryStatement, engine As ISharedContext) As String
        Return WithoutRows(query.Query.Transpile(engine).Last)
    End Function

    Private Function WithoutRows(sql As String) As String
        Dim tokens = SqlToken.TryTokenize(sql)
        If tokens Is Nothing Then Return sql
        Dim depth = 0
        For i = 0 To tokens.Count - 1
            Dim tk = tokens(i)
            If tk.IsSymbol("(") Then depth += 1
            If tk.IsSymbol(")") Then depth -= 1
            If depth = 0 AndAlso tk.IsWord("SELECT") Then
                Dim j = i + 1
                While j < tokens.Count AndAlso tokens(j).IsWord("DISTINCT", "ALL") : j += 1 : End While
                ' A query with its own TOP keeps it: it already limits its rows.
                If j < tokens.Count AndAlso tokens(j).IsWord("TOP") Then Return sql
                Dim at = If(j < tokens.Count, tokens(j).Start, sql.Length)
                Return sql.Insert(at, "TOP 0 ")
            End If
        Next
        Return sql
    End Function

End Module
