Imports ValmeZo
Imports System.IO
Imports System.Runtime.CompilerServices
Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Reading scripts into statements, with the project's strategies file, and writing them as
    ''' T-SQL.
    ''' </summary>
    Public Module ExtensionesParaParser

#Region "YAML header"
        ''' <summary>
        ''' Splits "---" header lines "---" from the content; the header is Nothing when the text
        ''' does not open with a fence line.
        ''' </summary>
        Private Function SplitYaml(text As String, ByRef header As String) As String
            header = Nothing
            If text Is Nothing Then Return Nothing
            Dim m = System.Text.RegularExpressions.Regex.Match(text, "\A\uFEFF?[ \t]*---[ \t]*\r?\n(?<h>(?:.*\r?\n)*?)[ \t]*---[ \t]*(\r?\n|\z)")
            If Not m.Success Then Return text
            header = m.Groups("h").Value.TrimEnd(ChrW(13), ChrW(10))
            Dim rest = text.Substring(m.Length)
            ' The blank line AddYamleHeader writes after the fence goes with the header.
            Return System.Text.RegularExpressions.Regex.Replace(rest, "\A\r?\n", String.Empty)
        End Function

        ''' <summary>The lines of the YAML header, without the fences; Nothing without header.</summary>
        <Extension>
        Public Function YamlHeader(text As String) As String
            Dim h As String = Nothing
            SplitYaml(text, h)
            Return h
        End Function

        ''' <summary>The text without its YAML header, with the replacements applied.</summary>
        <Extension>
        Public Function RemoveYamlHeader(text As String, Optional replacements As IEnumerable(Of Replacement) = Nothing) As String
            Dim h As String = Nothing
            Dim content = SplitYaml(text, h)
            For Each r In If(replacements, Enumerable.Empty(Of Replacement))
                If r IsNot Nothing Then content = r.Apply(content)
            Next
            Return content
        End Function

        <Extension>
        Public Function RemoveYamlHeader(file As FileInfo, Optional replacements As IEnumerable(Of Replacement) = Nothing) As String
            Return IO.File.ReadAllText(file.FullName).RemoveYamlHeader(replacements)
        End Function

        <Extension>
        Public Function YamlHeader(file As FileInfo) As String
            Return IO.File.ReadAllText(file.FullName).YamlHeader
        End Function
#End Region

#Region "Parse"
        ''' <summary>The statements of a script; a syntax error throws SyntaxErrorException.</summary>
        <Extension>
        Public Function ToInstructions(sydadexSql As String) As IEnumerable(Of IInstruccion)
            Return New ScriptParser(sydadexSql).Parse().Cast(Of IInstruccion).ToList
        End Function

        ''' <summary>The statements of a script, with the rules of the strategies file applied.</summary>
        <Extension>
        Public Function ToInstructions(sydadexSql As String, strategiesFile As FileInfo) As IEnumerable(Of IInstruccion)
            Dim nodes = New ScriptParser(sydadexSql).Parse()
            If strategiesFile IsNot Nothing AndAlso strategiesFile.Exists Then
                ApplyStrategies(nodes, ReadStrategies(strategiesFile))
            End If
            Return nodes.Cast(Of IInstruccion).ToList
        End Function

        ''' <summary>
        ''' As ToInstructions; the strategies file may be given as a FileInfo or as any object with
        ''' a FileInfo property (a project file).
        ''' </summary>
        <Extension>
        Public Function ToStatements(sydadexSql As String, Optional strategiesFile As Object = Nothing) As IEnumerable(Of IStatement)
            Return sydadexSql.ToInstructions(FileOf(strategiesFile))
        End Function

        Private Function FileOf(o As Object) As FileInfo
            If o Is Nothing Then Return Nothing
            If TypeOf o Is FileInfo Then Return DirectCast(o, FileInfo)
            Return TryCast(o.GetType.GetProperty("FileInfo")?.GetValue(o), FileInfo)
        End Function

        ''' <summary>The only statement of a script.</summary>
        <Extension>
        Public Function ToInstruction(sydadexSql As String) As IStatement
            Dim list = sydadexSql.ToInstructions.ToList
            If list.Count <> 1 Then Throw New Global.Crono.Sql.SyntaxErrorException($"{ValmeZo.Language.Literals.ThereIsASyntaxError} ({list.Count})")
            Return list(0)
        End Function

        <Extension>
        Public Function ToInstruction(item As ISydadexSql) As IStatement
            If TypeOf item Is IStatement Then Return DirectCast(item, IStatement)
            Return item.SydadexSql.ToInstruction
        End Function



        <Extension>
        Public Function TryToInstruction(sydadexSql As String) As IStatement
            Try
                Return sydadexSql.ToInstruction
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The query of a text (a SELECT, or the SELECT of a GRID / CHART / CSV); Nothing when the
        ''' text is no single query or does not read.
        ''' </summary>
        <Extension>
        Public Function TryToCronoConsulta(sydadexSql As String) As ICronoConsulta
            If String.IsNullOrWhiteSpace(sydadexSql) Then Return Nothing
            Dim stm = TryCast(sydadexSql.TryToInstruction, IQueryStatement)
            Return TryCast(stm?.Query, ICronoConsulta)
        End Function

        ''' <summary>The single SELECT of a text; anything else throws.</summary>
        <Extension>
        Public Function ToQueryStatement(sydadexSql As String) As IQueryStatement
            Dim q = TryCast(sydadexSql.ToInstruction, IQueryStatement)
            If q Is Nothing Then Throw New Global.Crono.Sql.SyntaxErrorException($"{ValmeZo.Language.Literals.ThereIsASyntaxError} SELECT?")
            Return q
        End Function

        Public Function ParseSingleSelect(sydadexSql As String, catalog As ICommonCatalog) As SelectStm
            Dim q = TryCast(sydadexSql.ToInstruction, SelectStm)
            If q Is Nothing Then Throw New Global.Crono.Sql.SyntaxErrorException($"{ValmeZo.Language.Literals.ThereIsASyntaxError} SELECT?")
            If catalog IsNot Nothing Then q.Catalog = catalog
            Return q
        End Function

        <Extension>
        Public Function ParseSingleSelect(catalog As ICommonCatalog, sydadexSql As String) As SelectStm
            Return ParseSingleSelect(sydadexSql, catalog)
        End Function

        ''' <summary>
        ''' The name of the first column of the SELECT whose expression does not read: a syntax
        ''' error, or (with a catalog) a name that is no item of the catalog nor a column of its
        ''' tables (of a calculated column: no other column of the SELECT). Nothing when every column reads.
        ''' </summary>
        <Extension>
        Public Function ColumnNameWithError(sydadexSql As String, catalog As ICatalog, Optional context As Object = Nothing) As String
            Dim stm = TryCast(sydadexSql.TryToInstruction, SelectStm)
            If stm Is Nothing Then Return Nothing
            For Each c In stm.Columns
                If c.Expression Is Nothing Then Return c.Alias
                If catalog Is Nothing Then Continue For
                Dim n = ExtensionesDeIExpression.NodeOf(c.Expression)
                n.Catalog = catalog
                For Each named In NamesIn(n)
                    Dim nameParts = named.Parts
                    ' The guid ([Name]|[guid]) goes along, so a renamed item is still found.
                    Dim one = New ExpressionNode With {.Kind = ExpressionNode.NodeKind.Name, .Parts = nameParts, .Name = named.Name, .Catalog = catalog}
                    ' A calculated column reads the other columns of the result, not the items of the catalog no column holds.
                    Dim otherColumn = c.IsCalculated AndAlso stm.Columns.Any(Function(o) o.Alias <> c.Alias AndAlso String.Equals(o.Alias, nameParts.Last, StringComparison.OrdinalIgnoreCase))
                    If (c.IsCalculated OrElse (one.BusinessItem Is Nothing AndAlso one.TableColumns.Count = 0)) AndAlso Not otherColumn Then Return c.Alias
                Next
            Next
            Return Nothing
        End Function

        Private Iterator Function NamesIn(n As ExpressionNode) As IEnumerable(Of ExpressionNode)
            If n.Kind = ExpressionNode.NodeKind.Name Then Yield n
            For Each a In n.Args
                For Each x In NamesIn(a)
                    Yield x
                Next
            Next
        End Function

        <Extension>
        Public Function IsValidSelect(sydadexSql As String) As Boolean
            If String.IsNullOrWhiteSpace(sydadexSql) Then Return False
            Try
                Return TypeOf sydadexSql.ToInstruction Is SelectStm
            Catch ex As Exception
                Return False
            End Try
        End Function

        <Extension>
        Public Function CheckIsValidSydadexSql(sydadexSql As String, options As SydadexSqlValidationOptions) As SydadexSqlValidationResult
            Try
                Select Case If(options?.SentenceType, SydadexSqlValidationType.Statement)
                    Case SydadexSqlValidationType.Expression
                        sydadexSql.ToExpression()
                    Case SydadexSqlValidationType.Select
                        ParseSingleSelect(sydadexSql, Nothing).Transpile(options?.EngineContext).ToList()
                    Case Else
                        sydadexSql.ToInstructions.Transpile(options?.EngineContext).ToList()
                End Select
                Return New SydadexSqlValidationResult
            Catch ex As Exception
                Return New SydadexSqlValidationResult(ex)
            End Try
        End Function
#End Region

#Region "Strategies"
        Private ReadOnly StrategiesCache As New Concurrent.ConcurrentDictionary(Of String, Tuple(Of Date, List(Of StrategyStatement)))

        Private Function ReadStrategies(file As FileInfo) As List(Of StrategyStatement)
            file.Refresh()
            Dim stamp = file.LastWriteTimeUtc
            Dim cached As Tuple(Of Date, List(Of StrategyStatement)) = Nothing
            If StrategiesCache.TryGetValue(file.FullName, cached) AndAlso cached.Item1 = stamp Then Return cached.Item2
            Dim rules = New ScriptParser(file.RemoveYamlHeader).Parse().OfType(Of StrategyStatement).ToList
            StrategiesCache(file.FullName) = Tuple.Create(stamp, rules)
            Return rules
        End Function

        Private Iterator Function Descendants(nodes As IEnumerable(Of ScriptNode)) As IEnumerable(Of ScriptNode)
            For Each n In nodes
                Yield n
                For Each d In Descendants(n.Children)
                    Yield d
                Next
            Next
        End Function

        ''' <summary>
        ''' Gives loads without a kind the kind of their schema's IF SCHEMA ... LOAD rule, marks
        ''' loads covered by an IF NOT EXISTS rule to create their target, and adds after each
        ''' top-level CREATE TABLE the statements of the IF SCHEMA rules of its schema.
        ''' </summary>
        Friend Sub ApplyStrategies(nodes As List(Of ScriptNode), rules As IEnumerable(Of StrategyStatement))
            If rules Is Nothing Then Return
            For Each etl In Descendants(nodes).OfType(Of EtlStatement).ToList
                If etl.Kind Is Nothing Then
                    Dim r = rules.FirstOrDefault(Function(x) x.Type = InstructionType.IfSchema AndAlso x.LoadKind IsNot Nothing AndAlso x.AppliesTo(etl.Main))
                    If r IsNot Nothing Then
                        etl.Kind = r.LoadKind
                        etl.ApplyKind()
                    End If
                End If
                If rules.Any(Function(x) x.Type = InstructionType.IfNotExists AndAlso x.AppliesTo(etl.Main)) Then etl.StrategyCreateTable = True
            Next
            Dim i = 0
            While i < nodes.Count
                Dim table = TryCast(nodes(i), CreateTableStatement)
                If table IsNot Nothing Then
                    For Each r In rules.Where(Function(x) x.Type = InstructionType.IfSchema AndAlso x.Rule IsNot Nothing AndAlso x.AppliesTo(table.Main))
                        For Each added In New ScriptParser(r.RuleTextFor(table.Main)).Parse()
                            i += 1
                            nodes.Insert(i, added)
                        Next
                    Next
                End If
                i += 1
            End While
        End Sub
#End Region

#Region "Transpile"
        ''' <summary>The T-SQL batches of a script, in order.</summary>
        <Extension>
        Public Function Transpile(sydadexSql As String, Optional context As Object = Nothing) As IEnumerable(Of String)
            Return sydadexSql.ToInstructions.Transpile(context)
        End Function

        <Extension>
        Public Function Transpile(statements As IEnumerable(Of IStatement), Optional context As Object = Nothing) As IEnumerable(Of String)
            Return statements.SelectMany(Function(s) s.Transpile(context)).ToList
        End Function

        <Extension>
        Public Function Transpile(statements As IEnumerable(Of IInstruccion), Optional context As Object = Nothing) As IEnumerable(Of String)
            Return statements.SelectMany(Function(s) s.Transpile(context)).ToList
        End Function

        ''' <summary>
        ''' True when every statement of the text reads and transpiles; a SELECT without catalog
        ''' of its own is read against the catalog given.
        ''' </summary>
        <Extension>
        Public Function IsTranspilable(sydadexSql As String, catalog As ICommonCatalog, Optional context As Object = Nothing) As Boolean
            If String.IsNullOrWhiteSpace(sydadexSql) Then Return False
            Try
                For Each stm In sydadexSql.ToInstructions
                    Dim q = TryCast(stm, SelectStm)
                    If q IsNot Nothing AndAlso q.Catalog Is Nothing Then q.Catalog = catalog
                    stm.Transpile(context).ToList()
                Next
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
#End Region

    End Module
End Namespace
