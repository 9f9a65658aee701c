Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Reads a script (T-SQL extended with the ETL statements) into ScriptNode trees. Statements
    ''' end at ";", at GO, or where the next statement begins; BEGIN ... END, IF/ELSE, WHILE and
    ''' procedure bodies nest their statements.
    ''' </summary>
    Friend Class ScriptParser

        ''' <summary>
        ''' The script text, never Nothing; token start and end offsets point into it.
        ''' </summary>
        Private ReadOnly Source As String
        ''' <summary>
        ''' The tokens of Source, read once; P is the index of the current token, shared by every
        ''' parse method, and each one leaves P just after what it read.
        ''' </summary>
        Private ReadOnly T As List(Of SqlToken)
        Private P As Integer
        ''' <summary>The statement the last WITH read introduces (SELECT, INSERT ...).</summary>
        Private WithBody As String

        ''' <summary>
        ''' Words that can begin a statement; BeginsStatement decides from the neighbouring tokens
        ''' whether they really do, and CollectReferences and ParseAlter also refuse them as names.
        ''' </summary>
        Private Shared ReadOnly Starters As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "SELECT", "INSERT", "UPDATE", "DELETE", "MERGE", "CREATE", "ALTER", "DROP", "EXEC", "EXECUTE",
            "DECLARE", "SET", "IF", "ELSE", "WHILE", "BEGIN", "END", "TRUNCATE", "USE", "PRINT", "RETURN",
            "RAISERROR", "THROW", "LOAD", "BULK", "GRID", "CHART", "CSV", "RUN", "CMD", "LOGGER", "WITH",
            "BREAK", "CONTINUE", "GOTO", "FETCH", "OPEN", "CLOSE", "DEALLOCATE", "COMMIT", "ROLLBACK", "DBCC",
            "GRANT", "REVOKE", "DENY", "WAITFOR", "STRATEGY", "ACTION"}

        ''' <summary>
        ''' The object word after ALTER or DROP that makes them a new statement, so ALTER TABLE t
        ''' DROP CONSTRAINT c stays one statement because CONSTRAINT is not listed.
        ''' </summary>
        Private Shared ReadOnly ObjectKinds As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "TABLE", "PROCEDURE", "PROC", "VIEW", "FUNCTION", "INDEX", "DATABASE", "SCHEMA", "TRIGGER",
            "SEQUENCE", "TYPE", "SYNONYM", "USER", "ROLE", "LOGIN", "STATISTICS", "ASSEMBLY"}

        ''' <summary>
        ''' SET begins a new statement only before a variable or one of these options; any other
        ''' SET, such as UPDATE's SET col = ..., continues the statement.
        ''' </summary>
        Private Shared ReadOnly SetOptions As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "NOCOUNT", "XACT_ABORT", "ANSI_NULLS", "QUOTED_IDENTIFIER", "DATEFORMAT", "DATEFIRST", "LANGUAGE",
            "TRANSACTION", "IDENTITY_INSERT", "ROWCOUNT", "ANSI_WARNINGS", "ARITHABORT", "STATISTICS",
            "LOCK_TIMEOUT", "DEADLOCK_PRIORITY", "CONCAT_NULL_YIELDS_NULL", "NUMERIC_ROUNDABORT", "ANSI_PADDING",
            "IMPLICIT_TRANSACTIONS", "FMTONLY", "NOEXEC", "PARSEONLY", "TEXTSIZE", "CONTEXT_INFO", "ANSI_DEFAULTS"}

        ''' <summary>Kinds a LOAD may name, with the type each gives.</summary>
        Friend Shared ReadOnly LoadKinds As New Dictionary(Of String, EtlType)(StringComparer.OrdinalIgnoreCase) From {
            {"INSERT", EtlType.Insert}, {"UPDATE", EtlType.Update}, {"UPSERT", EtlType.Upsert},
            {"MERGE", EtlType.Merge}, {"DELETE", EtlType.Remove}, {"REPLACE", EtlType.EraseInsert},
            {"HISTORY", EtlType.History}, {"MASTER", EtlType.HistoricoMaestro}}

        Public Sub New(source As String)
            ' A Nothing script is read as an empty one, which gives no tokens and no statements.
            Me.Source = If(source, String.Empty)
            T = SqlToken.Tokenize(Me.Source)
        End Sub

        Public Function Parse() As List(Of ScriptNode)
            Dim result As New List(Of ScriptNode)
            ' Each turn reads one statement from P; a ";" or GO gives Nothing and is left out of
            ' the result.
            While P < T.Count
                Dim node = ParseStatement()
                If node IsNot Nothing Then result.Add(node)
            End While
            Return result
        End Function

#Region "Tokens"
        ''' <summary>
        ''' Out-of-range offsets give Nothing, so lookahead and lookbehind need no bounds checks of
        ''' their own.
        ''' </summary>
        Private Function Tok(Optional offset As Integer = 0) As SqlToken
            Dim i = P + offset
            Return If(i >= 0 AndAlso i < T.Count, T(i), Nothing)
        End Function

        Private Function IsWordAt(offset As Integer, ParamArray words As String()) As Boolean
            Dim tk = Tok(offset)
            Return tk IsNot Nothing AndAlso tk.IsWord(words)
        End Function

        Private Function Fail(message As String) As Exception
            ' The error points at the current token, at the last token when P is past the end, or
            ' at an empty location at 0 when the script has no tokens; the caller throws the
            ' returned exception.
            Dim tk = If(Tok(), If(T.Count > 0, T(T.Count - 1), Nothing))
            Dim loc = If(tk Is Nothing, New Location(Source, 0, 0), New Location(Source, tk.Start, tk.Length))
            Return New Global.Crono.Sql.SyntaxErrorException($"{ValmeZo.Language.Literals.ThereIsASyntaxError} {message}", loc)
        End Function

        Private Sub Expect(word As String)
            ' Throws when the current word is not the expected one, otherwise steps over it.
            If Not IsWordAt(0, word) Then Throw Fail($"{word}?")
            P += 1
        End Sub

        ''' <summary>Reads a dotted name (a.[b].c); Nothing when no name is here.</summary>
        Private Function ReadIdentifier() As Identifier
            Dim tk = Tok()
            ' A name or a variable can open the identifier; anything else returns Nothing and
            ' leaves P unchanged.
            If tk Is Nothing OrElse Not (tk.IsName OrElse tk.Kind = SqlTokenKind.Variable) Then Return Nothing
            Dim parts As New List(Of String)
            Dim first = tk.Start
            Dim last = tk.End
            parts.Add(tk.Text) : P += 1
            While Tok() IsNot Nothing AndAlso Tok().IsSymbol(".")
                P += 1
                ' A dot not followed by a name adds an empty part: db..t is read as {"db", "",
                ' "t"}.
                If Tok() IsNot Nothing AndAlso Tok().IsName Then
                    parts.Add(Tok().Text) : last = Tok().End : P += 1
                Else
                    parts.Add(String.Empty)
                End If
            End While
            ' The location runs from the first token's start to the end of the last name read, so
            ' a trailing dot is not included.
            Return New Identifier(parts, New Location(Source, first, last - first))
        End Function

        Private Function StartOf(i As Integer) As Integer
            ' Past the last token the start is the end of the script.
            Return If(i < T.Count, T(i).Start, Source.Length)
        End Function

        Private Function EndOf(i As Integer) As Integer
            ' The end of the token before i, so the token range [first, last) maps to characters;
            ' 0 when i is 0.
            Return If(i > 0 AndAlso i <= T.Count, T(i - 1).End, 0)
        End Function

        ''' <summary>Skips a parenthesised group starting at the current "(".</summary>
        Private Sub SkipParens()
            ' P must be on "(" and ends just after the matching ")": for (a, (b)) the depth goes
            ' 1, 2, 1, 0 and the loop stops there; running out of tokens first throws.
            Dim depth = 0
            Do
                Dim tk = Tok()
                If tk Is Nothing Then Throw Fail(")")
                If tk.IsSymbol("(") Then depth += 1
                If tk.IsSymbol(")") Then depth -= 1
                P += 1
            Loop While depth > 0
        End Sub
#End Region

#Region "Statements"
        Private Function ParseStatement() As ScriptNode
            ' Expects P to be on a token; Parse, ParseBlock and the other callers check the count
            ' before calling.
            Dim tk = Tok()
            If tk.Kind = SqlTokenKind.Semicolon OrElse tk.Kind = SqlTokenKind.BatchSeparator Then
                P += 1
                Return Nothing
            End If
            Dim w = tk.Upper
            ' A statement that does not open with a word is read up to its end as Other.
            If tk.Kind <> SqlTokenKind.Word Then Return ParseSimple(InstructionType.Other)
            Select Case w
                Case "BEGIN"
                    ' BEGIN TRAN and its kin are single statements; any other BEGIN opens a block.
                    If IsWordAt(1, "TRAN", "TRANSACTION", "DISTRIBUTED", "DIALOG", "CONVERSATION") Then Return ParseSimple(InstructionType.Other)
                    Return ParseBlock()
                Case "IF"
                    ' IF SCHEMA and IF NOT EXISTS followed by a name are strategy rules; IF NOT
                    ' EXISTS ( ... ) is an ordinary IF with a subquery condition.
                    If IsWordAt(1, "SCHEMA") Then Return ParseStrategyRule(InstructionType.IfSchema)
                    If IsWordAt(1, "NOT") AndAlso IsWordAt(2, "EXISTS") AndAlso Tok(3) IsNot Nothing AndAlso Not Tok(3).IsSymbol("(") Then Return ParseStrategyRule(InstructionType.IfNotExists)
                    Return ParseConditional(True)
                Case "WHILE"
                    Return ParseConditional(False)
                Case "CREATE"
                    Return ParseCreate()
                Case "ALTER"
                    ' ALTER of a routine is read like its CREATE, with the name two tokens after
                    ' ALTER.
                    If IsWordAt(1, "PROCEDURE", "PROC") Then Return ParseRoutine(InstructionType.CreateProcedure, 2)
                    If IsWordAt(1, "FUNCTION") Then Return ParseRoutine(InstructionType.CreateFunction, 2)
                    If IsWordAt(1, "TRIGGER") Then Return ParseRoutine(InstructionType.Triggers, 2)
                    ' "VIEW" as the first word gives the view's allowance, so the view's own
                    ' SELECT stays in the statement.
                    If IsWordAt(1, "VIEW") Then Return ParseSimple(InstructionType.Alter, Nothing, "VIEW")
                    If IsWordAt(1, "INDEX") Then
                        Dim n = ParseSimple(InstructionType.Alter)
                        ' Any REBUILD in the statement's text turns ALTER INDEX into an index
                        ' rebuild.
                        If n.Text.ToUpperInvariant.Contains("REBUILD") Then n.Type = InstructionType.RebuildIndexes
                        Return n
                    End If
                    Return ParseAlter()
                Case "LOAD"
                    Return ParseLoad()
                Case "BULK"
                    ' BULK INSERT is T-SQL; any other BULK is an engine action whose text keeps
                    ' the BULK word.
                    If IsWordAt(1, "INSERT") Then Return ParseSimple(InstructionType.Other)
                    Return ParseAction(InstructionType.Bulk)
                Case "ACTION"
                    ' The ACTION word is stepped over, so the action's text begins after it.
                    P += 1
                    Return ParseAction(InstructionType.Action)
                Case "LOGGER"
                    Return ParseNamed(InstructionType.Logger, 1)
                Case "STRATEGY"
                    Return ParseNamed(InstructionType.Strategy, 1)
                Case "GRID", "CHART", "CSV"
                    Return ParseQueryCommand(w)
                Case "RUN", "CMD"
                    Return ParseCommand(w)
                Case "USE"
                    Return ParseNamed(InstructionType.Use, 1)
                Case "EXEC", "EXECUTE"
                    ' EXEC followed by a name takes that name as its main identifier; any other
                    ' form is a plain Exec.
                    If Tok(1) IsNot Nothing AndAlso Tok(1).IsName AndAlso Not Tok(1).IsSymbol("(") Then Return ParseNamed(InstructionType.Exec, 1)
                    Return ParseSimple(InstructionType.Exec)
                Case "SELECT"
                    Return ParseSelect()
                Case "WITH"
                    ' WithBody is cleared so a value left from an earlier WITH cannot change this
                    ' one's type.
                    WithBody = Nothing
                    Dim first = P
                    Dim n = ParseSimple(InstructionType.Select)
                    Select Case WithBody
                        ' A WITH that serves a SELECT is read again from its first token into a
                        ' SelectStm; the other bodies keep the node and only change its type, e.g.
                        ' WITH c AS (...) INSERT INTO t SELECT ... becomes Insert.
                        Case "SELECT" : P = first : n = ParseSimple(InstructionType.Select, New SelectStm)
                        Case "INSERT" : n.Type = InstructionType.Insert
                        Case "UPDATE" : n.Type = InstructionType.Update
                        Case "DELETE" : n.Type = InstructionType.Delete
                        Case "MERGE" : n.Type = InstructionType.Merge
                    End Select
                    Return n
                Case "INSERT"
                    ' INSERT INTO t has its name two tokens on and INSERT t one; DELETE FROM and
                    ' MERGE INTO below work the same way.
                    Return ParseDml(InstructionType.Insert, If(IsWordAt(1, "INTO"), 2, 1))
                Case "UPDATE"
                    ' UPDATE STATISTICS is a maintenance command, not a DML UPDATE.
                    If IsWordAt(1, "STATISTICS") Then Return ParseSimple(InstructionType.Other)
                    Return ParseDml(InstructionType.Update, 1)
                Case "DELETE"
                    Return ParseDml(InstructionType.Delete, If(IsWordAt(1, "FROM"), 2, 1))
                Case "MERGE"
                    Return ParseDml(InstructionType.Merge, If(IsWordAt(1, "INTO"), 2, 1))
                Case "TRUNCATE"
                    ' TRUNCATE TABLE t: the name is two tokens on.
                    Return ParseDml(InstructionType.TruncateTable, 2)
                Case "DBCC"
                    Dim n = ParseSimple(InstructionType.Other)
                    ' Any CHECKTABLE in the text marks the DBCC as a table check.
                    If n.Text.ToUpperInvariant.Contains("CHECKTABLE") Then n.Type = InstructionType.CheckTable
                    Return n
                Case "DECLARE"
                    Return ParseSimple(InstructionType.Declare)
                Case "SET"
                    Return ParseSimple(InstructionType.Set)
                Case "DROP"
                    ' DROP kind name: the name is two tokens on, after any IF EXISTS.
                    Return ParseNamed(InstructionType.Drop, 2)
                Case "SQL"
                    ' SQL `free text`: the text between the backquotes is the statement's T-SQL.
                    If Tok(1) Is Nothing OrElse Not Tok(1).Text.StartsWith("`") Then Return ParseSimple(InstructionType.Other)
                    ' The node covers the SQL word and the backquoted token (tokens P and P + 1),
                    ' and P steps over both.
                    Dim n = NodeFor(InstructionType.Other, P, P + 2, New FreeSqlStatement)
                    P += 2
                    SkipSemicolon()
                    Return n
                Case "END", "ELSE"
                    ' An END or ELSE that reaches here has no open BEGIN or IF; ParseBlock and
                    ' ParseConditional consume their own before this could be called.
                    Throw Fail(w)
                Case Else
                    Return ParseSimple(InstructionType.Other)
            End Select
        End Function

        ''' <summary>
        ''' True when the token at i begins a new statement inside the statement started by
        ''' first (a keyword that only continues it, as UPDATE's SET, is not).
        ''' </summary>
        Private Function BeginsStatement(i As Integer, first As String, ByRef allowance As Integer) As Boolean
            Dim tk = T(i)
            ' Only words in Starters can begin a statement; every other token continues the
            ' current one.
            If tk.Kind <> SqlTokenKind.Word OrElse Not Starters.Contains(tk.Text) Then Return False
            Dim u = tk.Upper
            Dim prev = If(i > 0, T(i - 1), Nothing)
            Dim nxt = If(i + 1 < T.Count, T(i + 1), Nothing)
            ' dwh.Load, l.Update: a name after a dot is a part of a name.
            If prev IsNot Nothing AndAlso prev.IsSymbol(".") Then Return False
            ' ON DELETE CASCADE, AFTER INSERT, UPDATE, UNION ALL SELECT, GRANT EXECUTE ...: clauses (SET ... ON ends its statement).
            If prev IsNot Nothing AndAlso {"INSERT", "UPDATE", "DELETE"}.Contains(u) AndAlso (prev.IsWord("FOR", "AFTER", "OF", "GRANT", "DENY", "REVOKE") OrElse (prev.IsWord("ON") AndAlso first <> "SET")) Then Return False
            ' SELECT or EXEC after UNION, ALL, EXCEPT, INTERSECT, FOR or a permission word is a
            ' part of the current statement.
            If prev IsNot Nothing AndAlso {"SELECT", "EXEC", "EXECUTE"}.Contains(u) AndAlso prev.IsWord("UNION", "ALL", "EXCEPT", "INTERSECT", "FOR", "GRANT", "DENY", "REVOKE") Then Return False
            ' A starter after a comma is an item of a list (GRANT SELECT, INSERT ...); only SELECT
            ' goes on to the checks below.
            If prev IsNot Nothing AndAlso prev.IsSymbol(",") AndAlso u <> "SELECT" Then Return False
            ' ... WITH ROLLBACK IMMEDIATE, CREATE OR ALTER ...: the same statement.
            If prev IsNot Nothing AndAlso ((u = "ROLLBACK" AndAlso prev.IsWord("WITH")) OrElse (u = "ALTER" AndAlso prev.IsWord("OR"))) Then Return False
            ' CREATE TABLE IF NOT EXISTS, DROP TABLE IF EXISTS, ADD IF NOT EXISTS ...
            If u = "IF" AndAlso prev IsNot Nothing AndAlso prev.IsWord("TABLE", "INDEX", "SCHEMA", "DATABASE", "ADD", "VIEW", "PROCEDURE", "PROC", "FUNCTION", "SEQUENCE", "TYPE", "TRIGGER", "CONSTRAINT", "COLUMN") Then Return False
            ' WHERE if(condition) = NO, QUALIFY if(...) = NO, SELECT if(...), CALCULATE if(...): the function IF inside an expression (SET ... ON ends its statement).
            If u = "IF" AndAlso nxt IsNot Nothing AndAlso nxt.IsSymbol("(") AndAlso prev IsNot Nothing AndAlso (prev.IsWord("SELECT", "WHERE", "QUALIFY", "CALCULATE", "AND", "OR", "NOT", "HAVING", "WHEN", "THEN") OrElse (prev.IsWord("ON") AndAlso first <> "SET" AndAlso first <> "ALTER") OrElse prev.IsSymbol("(") OrElse prev.IsSymbol("=")) Then Return False
            ' A MERGE holds INSERT, UPDATE and DELETE in its WHEN clauses, so before ";" or GO
            ' only CREATE or LOAD can end it.
            If first = "MERGE" Then Return u = "CREATE" OrElse u = "LOAD"
            Select Case u
                Case "WITH"
                    ' A view's own WITH (AS WITH c AS (...) SELECT, WITH SCHEMABINDING) goes with the view.
                    If allowance > 0 AndAlso first = "VIEW" Then Return False
                    ' A common table expression, not a table hint (WITH (NOLOCK)) or an option.
                    Return nxt IsNot Nothing AndAlso nxt.IsName AndAlso i + 2 < T.Count AndAlso (T(i + 2).IsWord("AS") OrElse T(i + 2).IsSymbol("("))
                Case "ALTER", "DROP"
                    ' ALTER or DROP begin a statement only before an object kind; inside an ALTER
                    ' statement only the kinds listed here do, so ALTER ... DROP USER stays in it.
                    Return nxt IsNot Nothing AndAlso ObjectKinds.Contains(nxt.Text) AndAlso (first <> "ALTER" OrElse nxt.IsWord("TABLE", "VIEW", "PROCEDURE", "PROC", "FUNCTION", "DATABASE", "SCHEMA", "SEQUENCE", "TRIGGER"))
                Case "SET"
                    ' The first SET of an UPDATE uses up the allowance and stays; in UPDATE t SET
                    ' a = 1 SET @x = 2 the second SET, before a variable, begins a new statement.
                    If allowance > 0 AndAlso first = "UPDATE" Then allowance -= 1 : Return False
                    Return nxt IsNot Nothing AndAlso (nxt.Kind = SqlTokenKind.Variable OrElse SetOptions.Contains(nxt.Text))
                Case "FETCH"
                    ' OFFSET n ROWS FETCH NEXT n ROWS ONLY, FETCH FIRST n ROWS ONLY: a clause of the query.
                    Return Not (prev.IsWord("ROW", "ROWS") OrElse (i + 3 < T.Count AndAlso (T(i + 2).IsWord("ROW", "ROWS") OrElse T(i + 3).IsWord("ROW", "ROWS"))))
                Case "OPEN", "CLOSE"
                    ' OPEN or CLOSE directly before "(" do not begin a statement.
                    Return nxt Is Nothing OrElse Not nxt.IsSymbol("(")
                Case "SELECT", "EXEC", "EXECUTE"
                    ' The first SELECT or EXEC of a statement that carries a query uses up the
                    ' allowance: in INSERT INTO t SELECT 1 SELECT 2 the statement ends before the
                    ' second SELECT.
                    If allowance > 0 AndAlso (first = "INSERT" OrElse first = "UPDATE" OrElse first = "LOAD" OrElse first = "VIEW" OrElse first = "WITH" OrElse first = "QUERY") Then allowance -= 1 : Return False
                    ' CREATE TABLE t AS SELECT: the table's query, as a view's.
                    If u = "SELECT" AndAlso prev IsNot Nothing AndAlso (prev.IsSymbol("(") OrElse (first = "TABLE" AndAlso prev.IsWord("AS"))) Then Return False
                    Return True
                Case "INSERT", "UPDATE", "DELETE", "MERGE"
                    ' Inside a WITH the first INSERT, UPDATE, DELETE or MERGE uses up the
                    ' allowance; any later one begins a statement.
                    If allowance > 0 AndAlso first = "WITH" Then allowance -= 1 : Return False
                    Return True
                Case "END", "ELSE"
                    Return True
                Case Else
                    ' Every other starter that survived the checks above begins a new statement.
                    Return True
            End Select
        End Function

        ''' <summary>Index of the token after the statement that begins at from.</summary>
        Private Function FindEnd(from As Integer, first As String) As Integer
            ' depth counts parentheses, and caseDepth keeps the END of a CASE from being read as a
            ' block's END.
            Dim depth = 0, caseDepth = 0
            ' An allowance of 1 lets one nested SELECT, EXEC or SET belong to the statement;
            ' "QUERY" gets it only when the query opens with WITH, so a plain query ends at its
            ' next SELECT.
            Dim allowance = If(first = "UPDATE" OrElse first = "INSERT" OrElse first = "LOAD" OrElse first = "VIEW" OrElse first = "WITH" OrElse (first = "QUERY" AndAlso T(from).IsWord("WITH")), 1, 0)
            Dim i = from
            While i < T.Count
                Dim tk = T(i)
                ' GO ends the statement at any depth; ";" ends it only outside parentheses.
                If tk.Kind = SqlTokenKind.BatchSeparator Then Return i
                If tk.Kind = SqlTokenKind.Semicolon AndAlso depth = 0 Then Return i
                If tk.IsSymbol("(") Then depth += 1
                If tk.IsSymbol(")") Then
                    depth -= 1
                    ' A ")" with no open "(" is reported at its own position.
                    If depth < 0 Then Throw New Global.Crono.Sql.SyntaxErrorException(ValmeZo.Language.Literals.ThereIsASyntaxError & " )", New Location(Source, tk.Start, 1))
                End If
                If depth = 0 AndAlso tk.Kind = SqlTokenKind.Word Then
                    ' When a WITH reaches its body at depth 0 the rest is judged as that
                    ' statement: in WITH c AS (SELECT ...) UPDATE t SET ..., the SELECT at depth 1
                    ' is ignored, UPDATE becomes first with allowance 1 for its SET, and WithBody
                    ' records it.
                    If first = "WITH" AndAlso i > from AndAlso tk.IsWord("SELECT", "INSERT", "UPDATE", "DELETE", "MERGE") Then
                        ' The statement the common table expressions serve: the rest follows its rules.
                        first = tk.Upper
                        WithBody = first
                        allowance = If(first = "INSERT" OrElse first = "UPDATE", 1, 0)
                        i += 1
                        Continue While
                    End If
                    ' INSERT ... VALUES (...): a SELECT after it is a statement of its own.
                    If first = "INSERT" AndAlso tk.IsWord("VALUES") Then allowance = 0
                    ' CASE and END are paired at depth 0; while a CASE is open no word can end the
                    ' statement.
                    If tk.IsWord("CASE") Then
                        caseDepth += 1
                    ElseIf tk.IsWord("END") AndAlso caseDepth > 0 Then
                        caseDepth -= 1
                    ElseIf caseDepth = 0 AndAlso i > from AndAlso BeginsStatement(i, first, allowance) Then
                        Return i
                    End If
                End If
                i += 1
            End While
            ' An unclosed "(" at the end of the tokens is reported at the statement's first token.
            If depth > 0 Then Throw New Global.Crono.Sql.SyntaxErrorException(ValmeZo.Language.Literals.ThereIsASyntaxError & " (", New Location(Source, T(from).Start, 1))
            ' Running off the end gives T.Count, the end of the script.
            Return i
        End Function

        Private Function NodeFor(type As InstructionType, first As Integer, last As Integer, Optional node As ScriptNode = Nothing) As ScriptNode
            ' Fills in the node (a new ScriptNode when none is given) with the characters from the
            ' start of token first to the end of token last - 1; an empty range gives Length 0
            ' instead of a negative one.
            If node Is Nothing Then node = New ScriptNode
            node.Type = type
            node.Source = Source
            node.Start = StartOf(first)
            node.Length = Math.Max(0, EndOf(last) - node.Start)
            Return node
        End Function

        Private Sub SkipSemicolon()
            ' Steps over one ";" at most; a GO is left for Parse or the caller to meet.
            If Tok() IsNot Nothing AndAlso Tok().Kind = SqlTokenKind.Semicolon Then P += 1
        End Sub

        Private Function ParseSimple(type As InstructionType, Optional node As ScriptNode = Nothing, Optional firstWord As String = Nothing) As ScriptNode
            Dim first = P
            ' firstWord replaces the statement's own first word in the end search, e.g. "VIEW" for
            ' CREATE VIEW so the view's SELECT stays in it.
            Dim e = FindEnd(P, If(firstWord, Tok().Upper))
            Dim n = NodeFor(type, first, e, node)
            CollectReferences(n, first, e)
            ' P moves to the token that ended the statement, then past one ";".
            P = e
            SkipSemicolon()
            Return n
        End Function

        ''' <summary>Words that end a table reference where an alias could stand.</summary>
        Private Shared ReadOnly NotAliases As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "WHERE", "JOIN", "INNER", "LEFT", "RIGHT", "FULL", "CROSS", "OUTER", "ON", "GROUP", "ORDER", "UNION",
            "HAVING", "OPTION", "SET", "VALUES", "OUTPUT", "USING", "WHEN", "EXCEPT", "INTERSECT", "FOR", "SELECT",
            "DEFAULT", "EXEC", "EXECUTE", "WITH", "APPLY", "PIVOT", "UNPIVOT", "TABLESAMPLE", "FROM", "AS", "INTO"}

        ''' <summary>Table names after FROM, JOIN, INTO, UPDATE, MERGE, USING, TABLE and REFERENCES.</summary>
        Private Sub CollectReferences(n As ScriptNode, first As Integer, last As Integer)
            ' found holds the table names read, aliases the names given to tables in the
            ' statement, adHoc the names of its common table expressions.
            Dim found As New List(Of Identifier)
            Dim aliases As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Dim adHoc As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            ' First pass: a name after WITH or a comma, with an optional column list, followed by
            ' AS ( is a common table expression, e.g. c in WITH c (x) AS (SELECT 1); the column
            ' list is skipped up to its first ")".
            For i = first To last - 2
                ' WITH name [(columns)] AS ( ... ), name AS ( ... ): names of the statement alone.
                If T(i).IsName AndAlso i > first AndAlso (T(i - 1).IsWord("WITH") OrElse T(i - 1).IsSymbol(",")) Then
                    Dim j = i + 1
                    If j < last AndAlso T(j).IsSymbol("(") Then
                        While j < last AndAlso Not T(j).IsSymbol(")") : j += 1 : End While
                        j += 1
                    End If
                    If j + 1 < last AndAlso T(j).IsWord("AS") AndAlso T(j + 1).IsSymbol("(") Then adHoc.Add(Identifier.Unbracket(T(i).Text))
                End If
            Next
            ' The loop stops one token early so T(i + 1) is always inside the range.
            For i = first To last - 2
                ' FROM DATABASE name reads a catalog, not a table.
                If T(i).IsWord("FROM") AndAlso T(i + 1).IsWord("DATABASE") Then Continue For
                ' A name after one of these words that is not a starter is read as a table, with P
                ' moved there for ReadIdentifier and restored afterwards.
                If T(i).IsWord("FROM", "JOIN", "INTO", "UPDATE", "MERGE", "USING", "REFERENCES", "APPLY") AndAlso T(i + 1).IsName AndAlso Not Starters.Contains(T(i + 1).Text) Then
                    Dim keep = P
                    P = i + 1
                    Dim id = ReadIdentifier()
                    ' A table-valued function call (FROM dbo.f(...)) is no table.
                    Dim isCall = Tok() IsNot Nothing AndAlso Tok().IsSymbol("(") AndAlso Not T(i).IsWord("INTO", "REFERENCES")
                    ' FROM dbo.Clientes [AS] c: c names the table in the rest of the statement.
                    Dim a = P
                    ' An optional AS and then a name that is no clause word or starter is the
                    ' alias: FROM dbo.Clientes AS c adds c.
                    If a < last AndAlso T(a).IsWord("AS") Then a += 1
                    If a < last AndAlso T(a).IsName AndAlso Not NotAliases.Contains(T(a).Text) AndAlso Not Starters.Contains(T(a).Text) Then aliases.Add(Identifier.Unbracket(T(a).Text))
                    P = keep
                    ' Variables (@t) and table-valued calls are not kept; INTO and REFERENCES are
                    ' never taken as calls, since a column list follows their table.
                    If id IsNot Nothing AndAlso Not id.Name.StartsWith("@") AndAlso Not isCall Then n.References.Add(id) : found.Add(id)
                End If
            Next
            For Each id In found
                ' Temporary tables (#t) and one-part names of common table expressions become ad
                ' hoc tables; a one-part name equal to an alias becomes an alias, e.g. the target
                ' of UPDATE c SET ... FROM dbo.Clientes c.
                If id.Name.StartsWith("#") OrElse (id.Parts.Count = 1 AndAlso adHoc.Contains(id.Name)) Then
                    id.Type = IdentifierType.AdHocTable
                ElseIf id.Parts.Count = 1 AndAlso aliases.Contains(id.Name) Then
                    id.Type = IdentifierType.Alias
                End If
            Next
        End Sub

        Private Function ParseNamed(type As InstructionType, nameAt As Integer) As ScriptNode
            Dim first = P
            Dim firstWord = Tok().Upper
            ' Looks ahead to the name, stepping over IF EXISTS, then rewinds and reads the whole
            ' statement: DROP TABLE IF EXISTS dbo.t gets dbo.t as its main name.
            P += nameAt
            If IsWordAt(0, "IF") AndAlso IsWordAt(1, "EXISTS") Then P += 2
            Dim id = ReadIdentifier()
            P = first
            ' The statement's own first word is passed on, so DROP, USE or EXEC decide where it
            ' ends.
            Dim n = ParseSimple(type, Nothing, firstWord)
            n.Main = id
            Return n
        End Function

        Private Function ParseDml(type As InstructionType, nameAt As Integer) As ScriptNode
            Dim first = P
            Dim firstWord = Tok().Upper
            P += nameAt
            ' TOP n, TOP (n), an optional PERCENT and an INTO or FROM after them are stepped over:
            ' in DELETE TOP (10) FROM t, the name read is t.
            If IsWordAt(0, "TOP") Then
                P += 1
                If Tok() IsNot Nothing AndAlso Tok().IsSymbol("(") Then SkipParens() Else P += 1
                If IsWordAt(0, "PERCENT") Then P += 1
                If IsWordAt(0, "INTO", "FROM") Then P += 1
            End If
            Dim id = ReadIdentifier()
            ' The builders' forms (UPDATE t SELECT, MERGE t NO_ALTER, INSERT t, INSERT INTO t SELECT) get their own T-SQL.
            Dim builderForm = (type = InstructionType.Update AndAlso IsWordAt(0, "SELECT")) OrElse (type = InstructionType.Merge AndAlso IsWordAt(0, "NO_ALTER")) OrElse (type = InstructionType.Insert AndAlso (nameAt = 1 OrElse IsWordAt(0, "SELECT")))
            P = first
            Dim n = ParseSimple(type, If(builderForm, New BuilderDmlStatement, Nothing), firstWord)
            ' UPDATE c ... FROM dbo.Clientes c: the target is an alias, as its reference says.
            Dim same = TryCast(n.References.FirstOrDefault(Function(r) id IsNot Nothing AndAlso r.Equals(id)), Identifier)
            If same IsNot Nothing Then id.Type = same.Type
            n.Main = id
            Return n
        End Function

        Private Function ParseSelect() As ScriptNode
            ' A plain SELECT is read into a SelectStm so the other code can find it as a query.
            Return ParseSimple(InstructionType.Select, New SelectStm)
        End Function

        Private Function ParseBlock() As ScriptNode
            Dim first = P
            ' BEGIN TRY and BEGIN CATCH step over two words, any other BEGIN over one.
            Dim isTry = IsWordAt(1, "TRY")
            Dim isCatch = IsWordAt(1, "CATCH")
            P += If(isTry OrElse isCatch, 2, 1)
            Dim node As New ScriptNode With {.Type = InstructionType.Blocks, .Source = Source}
            Do
                ' Running out of tokens or meeting GO before the END throws; END CONVERSATION is a
                ' statement inside the block, not its end.
                If P >= T.Count Then Throw Fail("END?")
                If IsWordAt(0, "END") AndAlso Not IsWordAt(1, "CONVERSATION") Then Exit Do
                If Tok().Kind = SqlTokenKind.BatchSeparator Then Throw Fail("END?")
                Dim child = ParseStatement()
                If child IsNot Nothing Then node.AddChild(child)
            Loop
            ' Steps over END, and over the TRY or CATCH that closes a TRY or CATCH block.
            P += 1
            If (isTry AndAlso IsWordAt(0, "TRY")) OrElse (isCatch AndAlso IsWordAt(0, "CATCH")) Then P += 1
            ' BEGIN TRY ... END TRY BEGIN CATCH ... END CATCH: one statement, as T-SQL wants it.
            If isTry AndAlso IsWordAt(0, "BEGIN") AndAlso IsWordAt(1, "CATCH") Then node.AddChild(ParseBlock())
            ' The block's range is set only now, when P is after its END (and after any CATCH
            ' block).
            NodeFor(InstructionType.Blocks, first, P, node)
            SkipSemicolon()
            Return node
        End Function

        ''' <summary>IF condition statement [ELSE statement], WHILE condition statement.</summary>
        Private Function ParseConditional(withElse As Boolean) As ScriptNode
            Dim first = P
            ' The condition runs until the first word that begins a statement, found with IF's
            ' rules; WHILE uses them too.
            Dim condEnd = FindEnd(P, "IF")
            ' The condition must end at a word, the body's first; ";", GO or the end of the script
            ' there throws.
            If condEnd >= T.Count OrElse T(condEnd).Kind <> SqlTokenKind.Word Then Throw Fail("IF")
            Dim node As New ScriptNode With {.Type = InstructionType.ControlFlow, .Source = Source}
            ' Table names in the condition (IF EXISTS (SELECT ... FROM t)) belong to the IF or
            ' WHILE node itself.
            CollectReferences(node, first, condEnd)
            P = condEnd
            node.AddChild(ParseStatement())
            If withElse AndAlso IsWordAt(0, "ELSE") Then
                P += 1
                ' An ELSE with nothing after it throws.
                If Tok() Is Nothing Then Throw Fail("ELSE")
                node.AddChild(ParseStatement())
            End If
            Return NodeFor(InstructionType.ControlFlow, first, P, node)
        End Function

        ''' <summary>IF SCHEMA name rule / IF NOT EXISTS name rule, in a strategies file.</summary>
        Private Function ParseStrategyRule(type As InstructionType) As ScriptNode
            Dim first = P
            ' Steps over IF SCHEMA (two words) or IF NOT EXISTS (three) to the name the rule
            ' applies to.
            P += If(type = InstructionType.IfSchema, 2, 3)
            Dim node As New StrategyStatement
            node.Main = ReadIdentifier()
            If node.Main Is Nothing Then Throw Fail("SCHEMA?")
            ' RuleStart is the index of the rule's first token, not a character offset.
            node.RuleStart = P
            If Tok() Is Nothing Then Throw Fail("?")
            ' A LOAD rule keeps only its kind word; a missing or unknown kind leaves LoadKind
            ' Nothing.
            If IsWordAt(0, "LOAD") Then
                P += 1
                node.LoadKind = ReadLoadKind()
            ElseIf type = InstructionType.IfNotExists AndAlso IsWordAt(0, "CREATE") AndAlso IsWordAt(1, "TABLE") AndAlso (Tok(2) Is Nothing OrElse Tok(2).Kind = SqlTokenKind.Semicolon OrElse Tok(2).Kind = SqlTokenKind.BatchSeparator OrElse Tok(2).IsWord("IF", "CREATE", "STRATEGY")) Then
                ' IF NOT EXISTS schema CREATE TABLE: the loads create their missing targets.
                P += 2
            Else
                ' Any other rule is one statement, parsed and kept as the rule.
                Dim body = ParseStatement()
                If body IsNot Nothing Then node.Rule = body
            End If
            NodeFor(type, first, P, node)
            SkipSemicolon()
            Return node
        End Function

        Private Function ReadLoadKind() As String
            ' Not a LOAD kind word: Nothing, and P stays where it was.
            If Tok() Is Nothing OrElse Tok().Kind <> SqlTokenKind.Word OrElse Not LoadKinds.ContainsKey(Tok().Text) Then Return Nothing
            Dim kind = Tok().Upper
            P += 1
            ' REPLACE ALL is read as one kind.
            If kind = "REPLACE" AndAlso IsWordAt(0, "ALL") Then kind = "REPLACE ALL" : P += 1
            Return kind
        End Function

        Private Function ParseCreate() As ScriptNode
            Dim first = P
            Dim k = 1
            ' k is the offset of the object word: 1 after CREATE, 3 after CREATE OR ALTER or
            ' CREATE OR REPLACE.
            If IsWordAt(k, "OR") AndAlso IsWordAt(k + 1, "ALTER", "REPLACE") Then k += 2
            ' No token there gives an empty kind, which falls to Other.
            Dim kind = If(Tok(k)?.Upper, "")
            Select Case kind
                Case "PROCEDURE", "PROC"
                    Return ParseRoutine(InstructionType.CreateProcedure, k + 1)
                Case "FUNCTION"
                    Return ParseRoutine(InstructionType.CreateFunction, k + 1)
                Case "TRIGGER"
                    Return ParseRoutine(InstructionType.Triggers, k + 1)
                Case "TABLE"
                    Return ParseCreateTable(k + 1)
                Case "VIEW"
                    ' The name is read ahead, then the statement is read from CREATE with "VIEW"
                    ' as its first word so the view's SELECT or WITH stays in it.
                    P += k + 1
                    Dim id = ReadIdentifier()
                    P = first
                    Dim n = ParseSimple(InstructionType.CreateView, Nothing, "VIEW")
                    n.Main = id
                    Return n
                Case "SCHEMA", "DATABASE"
                    Dim n = New ConditionalCreateStatement With {.ObjectKind = kind}
                    P += k + 1
                    ' IF NOT EXISTS is recorded and stepped over; a missing name throws.
                    If IsWordAt(0, "IF") AndAlso IsWordAt(1, "NOT") AndAlso IsWordAt(2, "EXISTS") Then n.IfNotExists = True : P += 3
                    n.Main = ReadIdentifier()
                    If n.Main Is Nothing Then Throw Fail(kind)
                    P = first
                    Return ParseSimple(If(kind = "SCHEMA", InstructionType.Schemas, InstructionType.CreateDatabase), n, "CREATE")
                Case "UNIQUE", "CLUSTERED", "NONCLUSTERED", "INDEX", "COLUMNSTORE"
                    Return ParseCreateIndex(k)
                Case "TYPE"
                    Dim n = ParseNamed(InstructionType.Types, k + 1)
                    Dim u = n.Text.ToUpperInvariant
                    ' The upper-cased text decides the type's kind: AS TABLE makes a table type,
                    ' FROM a column type, anything else stays Types.
                    If System.Text.RegularExpressions.Regex.IsMatch(u, "\bAS\s+TABLE\b") Then
                        n.Type = InstructionType.Types_TableTypes
                    ElseIf System.Text.RegularExpressions.Regex.IsMatch(u, "\bFROM\b") Then
                        n.Type = InstructionType.Types_ColumnsTypes
                    End If
                    Return n
                Case "SEQUENCE"
                    Return ParseNamed(InstructionType.Sequences, k + 1)
                Case "ETL"
                    If Not IsWordAt(k + 1, "PROCESS") Then Throw Fail("PROCESS?")
                    ' CREATE ETL PROCESS name is always marked IfNotExists; PROCESS and the name
                    ' are required.
                    Dim n = New ConditionalCreateStatement With {.ObjectKind = "ETL PROCESS", .IfNotExists = True}
                    P += k + 2
                    n.Main = ReadIdentifier()
                    If n.Main Is Nothing Then Throw Fail("PROCESS")
                    P = first
                    Return ParseSimple(InstructionType.CreateEtlProcess, n, "CREATE")
                Case "LOGGER"
                    Return ParseNamed(InstructionType.Logger, k + 1)
                Case Else
                    Return ParseSimple(InstructionType.Other)
            End Select
        End Function

        ''' <summary>
        ''' CREATE PROCEDURE [name] [parameters] [WITH ...] AS body. The body runs to the end of
        ''' the batch or to the next CREATE of a routine, view, schema or database; a body written as a string, to its ";".
        ''' </summary>
        Private Function ParseRoutine(type As InstructionType, nameAt As Integer) As ScriptNode
            Dim first = P
            P += nameAt
            Dim node As ScriptNode = If(type = InstructionType.CreateProcedure, New CreateProcedureStatement, New ScriptNode)
            ' A routine with AS directly after its kind word has no name.
            If Not IsWordAt(0, "AS") Then node.Main = ReadIdentifier()
            ' Header: parameters, RETURNS, ON table ... up to AS at depth 0.
            Dim depth = 0
            While P < T.Count
                Dim tk = Tok()
                If tk.Kind = SqlTokenKind.BatchSeparator Then Throw Fail("AS?")
                If tk.IsSymbol("(") Then depth += 1
                If tk.IsSymbol(")") Then depth -= 1
                ' AS at depth 0 ends the header, except after a variable (@p AS int) and after
                ' RETURNS or EXECUTE (WITH EXECUTE AS CALLER) unless that word follows a dot.
                If depth = 0 AndAlso tk.IsWord("AS") AndAlso Not (P > 0 AndAlso T(P - 1).Kind = SqlTokenKind.Variable) AndAlso Not (IsWordAt(-1, "RETURNS", "EXECUTE") AndAlso Not (P > 1 AndAlso T(P - 2).IsSymbol("."))) Then Exit While
                ' A trigger's ON table is added as a reference of the routine.
                If depth = 0 AndAlso tk.IsWord("ON") AndAlso type = InstructionType.Triggers Then
                    P += 1
                    Dim t = ReadIdentifier()
                    If t IsNot Nothing Then node.References.Add(t)
                    Continue While
                End If
                P += 1
            End While
            ' Reaching the end of the script or a GO before the header's AS throws.
            If P >= T.Count Then Throw Fail("AS?")
            P += 1
            ' BodyStart is the character offset of the first token after AS.
            If TypeOf node Is CreateProcedureStatement Then DirectCast(node, CreateProcedureStatement).BodyStart = StartOf(P)
            ' PostgreSQL's AS $$ ... $$ [LANGUAGE x].
            Dim stringBody = Tok() IsNot Nothing AndAlso Tok().Kind = SqlTokenKind.String
            While P < T.Count
                Dim tk = Tok()
                ' GO ends the body and stays unread for the caller.
                If tk.Kind = SqlTokenKind.BatchSeparator Then Exit While
                If tk.IsWord("CREATE") Then
                    Dim k = 1
                    If IsWordAt(k, "OR") AndAlso IsWordAt(k + 1, "ALTER", "REPLACE") Then k += 2
                    ' A CREATE of another routine, view, trigger, schema or database ends the body
                    ' without being read; other CREATE statements become part of the body.
                    If IsWordAt(k, "PROCEDURE", "PROC", "FUNCTION", "VIEW", "TRIGGER", "SCHEMA", "DATABASE") Then Exit While
                End If
                ' An END or ELSE at body level has no opening BEGIN or IF in the body and throws.
                If tk.IsWord("END", "ELSE") Then Throw Fail(tk.Text)
                Dim child = ParseStatement()
                If child IsNot Nothing Then node.AddChild(child)
                If stringBody Then Exit While
            End While
            Return NodeFor(type, first, P, node)
        End Function

        Private Function ParseCreateTable(nameAt As Integer) As ScriptNode
            Dim first = P
            P += nameAt
            Dim node As New CreateTableStatement With {.Source = Source}
            ' IF NOT EXISTS is recorded and stepped over; a missing name throws.
            If IsWordAt(0, "IF") AndAlso IsWordAt(1, "NOT") AndAlso IsWordAt(2, "EXISTS") Then node.IfNotExists = True : P += 3
            node.Main = ReadIdentifier()
            If node.Main Is Nothing Then Throw Fail("TABLE")
            If Tok() IsNot Nothing AndAlso Tok().IsSymbol("(") Then
                Dim open = P
                ' The definitions between the outer parentheses are split at top-level commas, so
                ' decimal(10,2) stays in one definition.
                SkipParens()
                node.ReadDefinitions(SplitTopLevel(open + 1, P - 1))
            End If
            P = first
            ' The statement is then read again from CREATE with "TABLE" as its first word, so
            ' CREATE TABLE t AS SELECT keeps its query.
            ParseSimple(InstructionType.CreateTable, node, "TABLE")
            For Each fk In node.ForeignKeys
                ' Each foreign key's referenced table is added as a reference after ParseSimple
                ' has collected the others.
                node.References.Add(fk.ReferencedTable)
            Next
            Return node
        End Function

        ''' <summary>Token ranges between top-level commas of [from, until).</summary>
        Friend Function SplitTopLevel(from As Integer, until As Integer) As List(Of List(Of SqlToken))
            ' Splits tokens [from, until) at commas outside parentheses and drops the commas: for
            ' a int, b decimal(10,2) it gives two pieces; a piece before a comma can be empty, and
            ' an empty last piece is dropped.
            Dim result As New List(Of List(Of SqlToken))
            Dim cur As New List(Of SqlToken)
            Dim depth = 0
            For i = from To until - 1
                Dim tk = T(i)
                If tk.IsSymbol("(") Then depth += 1
                If tk.IsSymbol(")") Then depth -= 1
                If depth = 0 AndAlso tk.IsSymbol(",") Then
                    result.Add(cur) : cur = New List(Of SqlToken)
                Else
                    cur.Add(tk)
                End If
            Next
            If cur.Count > 0 Then result.Add(cur)
            Return result
        End Function

        Private Function ParseCreateIndex(k As Integer) As ScriptNode
            Dim first = P
            Dim node As New IndexStatement
            P += k
            ' UNIQUE, CLUSTERED, NONCLUSTERED and COLUMNSTORE may come in any order; only UNIQUE
            ' and CLUSTERED set flags.
            While IsWordAt(0, "UNIQUE", "CLUSTERED", "NONCLUSTERED", "COLUMNSTORE")
                If IsWordAt(0, "UNIQUE") Then node.IsUniqueIndex = True
                If IsWordAt(0, "CLUSTERED") Then node.IsClusteredIndex = True
                P += 1
            End While
            ' INDEX must follow the modifiers; otherwise Expect throws.
            Expect("INDEX")
            If IsWordAt(0, "IF") AndAlso IsWordAt(1, "NOT") AndAlso IsWordAt(2, "EXISTS") Then node.IfNotExists = True : P += 3
            ' ON directly after INDEX means a nameless index.
            If Not IsWordAt(0, "ON") Then node.Main = ReadIdentifier()
            Expect("ON")
            node.TableName = ReadIdentifier()
            ' ON and a table name are required; the table also becomes a reference.
            If node.TableName Is Nothing Then Throw Fail("ON")
            node.References.Add(node.TableName)
            ' PostgreSQL's USING method comes before the columns.
            If IsWordAt(0, "USING") Then P += 2
            If Tok() IsNot Nothing AndAlso Tok().IsSymbol("(") Then
                Dim open = P
                SkipParens()
                For Each part In SplitTopLevel(open + 1, P - 1)
                    ' Only the first token of each column entry is kept, so Fecha DESC gives
                    ' Fecha.
                    If part.Count > 0 Then node.IndexColumns.Add(Identifier.Unbracket(part(0).Text))
                Next
            ElseIf node.Main Is Nothing Then
                ' A nameless index is named after its columns.
                Throw Fail("(")
            End If
            P = first
            ' The whole statement is read from CREATE with "INDEX" as its first word.
            Return ParseSimple(InstructionType.CreateIndex, node, "INDEX")
        End Function

        ''' <summary>ALTER TABLE t [WITH CHECK] ADD [IF NOT EXISTS] CONSTRAINT c FOREIGN KEY ...</summary>
        Private Function ParseAlter() As ScriptNode
            Dim first = P
            ' Only ALTER TABLE is read in detail; every other ALTER is a plain Alter up to its
            ' end.
            If Not IsWordAt(1, "TABLE") Then Return ParseSimple(InstructionType.Alter)
            P += 2
            Dim table = ReadIdentifier()
            Dim node As New ConditionalCreateStatement With {.ObjectKind = "CONSTRAINT"}
            ' Words that are not starters are stepped over until ADD.
            While P < T.Count AndAlso Not IsWordAt(0, "ADD") AndAlso Tok().Kind = SqlTokenKind.Word AndAlso Not Starters.Contains(Tok().Text)
                P += 1
            End While
            Dim type = InstructionType.Alter
            If IsWordAt(0, "ADD") Then
                P += 1
                ' IF NOT EXISTS and CONSTRAINT name after ADD are recorded on the node.
                If IsWordAt(0, "IF") AndAlso IsWordAt(1, "NOT") AndAlso IsWordAt(2, "EXISTS") Then node.IfNotExists = True : P += 3
                If IsWordAt(0, "CONSTRAINT") Then
                    P += 1
                    node.ConstraintName = ReadIdentifier()
                End If
                ' A FOREIGN word anywhere after ADD, up to the statement's end, makes the
                ' statement a foreign key.
                Dim e = FindEnd(first, "ALTER")
                For i = P To e - 1
                    If T(i).IsWord("FOREIGN") Then type = InstructionType.Tables_Fks
                Next
            End If
            P = first
            ParseSimple(type, node, "ALTER")
            ' Main is set after ParseSimple, on the table read before ADD.
            node.Main = table
            Return node
        End Function

        ''' <summary>
        ''' LOAD [kind] [INTO] target [KEY (columns)] [IDENTITY column [CLUSTERED]] [BUSINESS KEY]
        ''' [CREATE TABLE] source, the source being a SELECT, FROM table or VALUES (...).
        ''' </summary>
        Private Function ParseLoad() As ScriptNode
            Dim first = P
            P += 1
            Dim node As New EtlStatement
            ' The kind is optional; without one Kind stays Nothing. INTO is optional and a target
            ' is required.
            node.Kind = ReadLoadKind()
            If IsWordAt(0, "INTO") Then P += 1
            node.Main = ReadIdentifier()
            If node.Main Is Nothing Then Throw Fail("LOAD INTO?")
            ' KEY, IDENTITY, BUSINESS KEY and CREATE TABLE may come in any order and may repeat;
            ' the first other token ends the options.
            Do
                If IsWordAt(0, "KEY") Then
                    P += 1
                    If Tok() Is Nothing OrElse Not Tok().IsSymbol("(") Then Throw Fail("KEY (")
                    Dim open = P
                    SkipParens()
                    For Each part In SplitTopLevel(open + 1, P - 1)
                        ' The last token of each key entry is kept: KEY (t.Id, Fecha) gives Id and
                        ' Fecha.
                        If part.Count > 0 Then node.Keys.Add(Identifier.Unbracket(part.Last.Text))
                    Next
                ElseIf IsWordAt(0, "IDENTITY") Then
                    P += 1
                    Dim c = ReadIdentifier()
                    If c Is Nothing Then Throw Fail("IDENTITY")
                    node.IdentityColumnName = c.Name
                    If IsWordAt(0, "CLUSTERED") Then node.IdentityClustered = True : P += 1
                ElseIf IsWordAt(0, "BUSINESS") AndAlso IsWordAt(1, "KEY") Then
                    node.WithBusinessKey = True : P += 2
                ElseIf IsWordAt(0, "CREATE") AndAlso IsWordAt(1, "TABLE") Then
                    node.WithCreateTable = True : P += 2
                Else
                    Exit Do
                End If
            Loop
            ' A source must follow the options; the end of the script, ";" or GO throws.
            If Tok() Is Nothing OrElse Tok().Kind = SqlTokenKind.Semicolon OrElse Tok().Kind = SqlTokenKind.BatchSeparator Then Throw Fail("SELECT?")
            Dim sourceFirst = P
            Dim sourceEnd As Integer
            If IsWordAt(0, "VALUES") Then
                node.IsValues = True
                ' VALUES rows run to where FindEnd ends a VALUES statement.
                sourceEnd = FindEnd(P, "VALUES")
            ElseIf IsWordAt(0, "FROM") Then
                P += 1
                Dim src = ReadIdentifier()
                If src Is Nothing Then Throw Fail("FROM")
                sourceEnd = P
                ' FROM table builds a query of its own: its Source is the text SELECT * FROM name,
                ' not the script, and it covers all of that text.
                Dim q = New SelectStm With {.Type = InstructionType.Select, .Source = "SELECT * FROM " & src.FullName, .Start = 0}
                q.Length = q.Source.Length
                q.References.Add(src)
                node.SourceQuery = q
            Else
                If Not IsWordAt(0, "SELECT", "WITH") Then Throw Fail("SELECT?")
                ' A SELECT or WITH source ends where a query ends; the allowance for a nested
                ' SELECT applies only when it opens with WITH.
                sourceEnd = FindEnd(P, "QUERY")
            End If
            If node.SourceQuery Is Nothing Then
                Dim q = NodeFor(InstructionType.Select, sourceFirst, sourceEnd, New SelectStm)
                CollectReferences(q, sourceFirst, sourceEnd)
                node.SourceQuery = DirectCast(q, SelectStm)
            End If
            ' The source's table names are also references of the LOAD itself.
            node.References.AddRange(node.SourceQuery.References)
            P = sourceEnd
            ' The LOAD node covers the script from LOAD to the end of its source, with type
            ' Insert, before ApplyKind runs.
            NodeFor(InstructionType.Insert, first, P, node)
            node.SourceQuery.ParentNode = node
            node.ApplyKind()
            SkipSemicolon()
            Return node
        End Function

        ''' <summary>BULK ... / ACTION ...: an engine action written in SDL, up to ";" or GO.</summary>
        Private Function ParseAction(type As InstructionType) As ScriptNode
            Dim first = P
            ' Everything up to ";" or GO is the action's text; neither is part of it.
            While P < T.Count AndAlso T(P).Kind <> SqlTokenKind.Semicolon AndAlso T(P).Kind <> SqlTokenKind.BatchSeparator
                P += 1
            End While
            Dim node = NodeFor(type, first, P, New ActionStatement)
            SkipSemicolon()
            Return node
        End Function

        ''' <summary>GRID / CHART / CSV [options] SELECT ...</summary>
        Private Function ParseQueryCommand(word As String) As ScriptNode
            Dim first = P
            Dim node As ScriptNode
            Select Case word
                Case "GRID" : node = New GridStatement
                Case "CHART" : node = New ChartStatement
                Case Else : node = New CsvStatement
            End Select
            P += 1
            Dim optionsStart = P
            ' The options are every token before the first SELECT or WITH; meeting ";", GO or the
            ' end first throws.
            While P < T.Count AndAlso Not IsWordAt(0, "SELECT", "WITH") AndAlso T(P).Kind <> SqlTokenKind.Semicolon AndAlso T(P).Kind <> SqlTokenKind.BatchSeparator
                P += 1
            End While
            If Not IsWordAt(0, "SELECT", "WITH") Then Throw Fail("SELECT?")
            ' OptionsText runs from the first option token's start to the last one's end, or is
            ' empty: GRID Sales SELECT ... gives "Sales".
            DirectCast(node, QueryCommandStatement).OptionsText = If(P > optionsStart, Source.Substring(StartOf(optionsStart), EndOf(P) - StartOf(optionsStart)), String.Empty)
            Dim qFirst = P
            ' The query is a SelectStm child, so QueryCommandStatement.Query and Transpile find
            ' it.
            Dim qEnd = FindEnd(P, "QUERY")
            Dim q = NodeFor(InstructionType.Select, qFirst, qEnd, New SelectStm)
            CollectReferences(q, qFirst, qEnd)
            node.AddChild(q)
            P = qEnd
            NodeFor(If(word = "GRID", InstructionType.Grid, If(word = "CHART", InstructionType.Chart, InstructionType.Csv)), first, P, node)
            SkipSemicolon()
            Return node
        End Function

        ''' <summary>RUN file / CMD program arguments ..., up to the end of the line or ";".</summary>
        Private Function ParseCommand(word As String) As ScriptNode
            Dim first = P
            Dim node As CommandStatement = If(word = "RUN", CType(New RunStatement, CommandStatement), New CmdStatement)
            P += 1
            ' Arguments are limited to the line of the command word: lineEnd is the first line
            ' feed after it, or the end of the script.
            Dim lineEnd = Source.IndexOf(vbLf, T(first).Start, StringComparison.Ordinal)
            If lineEnd < 0 Then lineEnd = Source.Length
            Dim argsStart = If(P < T.Count, T(P).Start, lineEnd)
            ' Tokens are stepped over up to that line's end or a ";", so P ends on the next line's
            ' first token.
            While P < T.Count AndAlso T(P).Start < lineEnd AndAlso T(P).Kind <> SqlTokenKind.Semicolon
                P += 1
            End While
            ' The arguments are cut from the line's text rather than its tokens, so a.txt stays
            ' one word.
            If argsStart < lineEnd AndAlso EndOf(P) > argsStart Then
                ' The words of the line as written (a.txt stays one word); quotes group words.
                Dim line = Source.Substring(argsStart, EndOf(P) - argsStart)
                ' Each match is a single-quoted text with '' inside, a double-quoted text, or a
                ' run of non-spaces: RUN "my file.sql" gives my file.sql.
                For Each m As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(line, "N?'(?:[^']|'')*'|""[^""]*""|\S+")
                    node.Arguments.Add(If(m.Value.StartsWith("""") AndAlso m.Value.Length > 1, m.Value.Substring(1, m.Value.Length - 2), Unquote(m.Value)))
                Next
            End If
            ' RUN or CMD with no argument on its line throws.
            If node.Arguments.Count = 0 Then Throw Fail(word)
            NodeFor(If(word = "RUN", InstructionType.Run, InstructionType.Cmd), first, P, node)
            SkipSemicolon()
            Return node
        End Function

        Friend Shared Function Unquote(text As String) As String
            ' An N prefix is dropped; a single-quoted text loses its quotes and '' becomes ', so
            ' N'it''s' gives it's; anything else goes to Identifier.Unbracket.
            If text.StartsWith("N'") Then text = text.Substring(1)
            If text.Length >= 2 AndAlso text.StartsWith("'") AndAlso text.EndsWith("'") Then Return text.Substring(1, text.Length - 2).Replace("''", "'")
            Return Identifier.Unbracket(text)
        End Function
#End Region

    End Class
End Namespace
