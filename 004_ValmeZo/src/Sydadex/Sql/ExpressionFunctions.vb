Imports System.Globalization
Imports ValmeZo
Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' The functions expressions may call: the usual SQL ones (IIF, ISNULL, COALESCE, CONCAT,
    ''' UPPER, LEN, LEFT, SUBSTRING, REPLACE, DATEADD, DATEDIFF, YEAR, GETDATE, CAST, ROUND ...),
    ''' NAMEOF(x) (the name written), VALUEOF(x) (its value), FILE(path), DIRECTORY(path) and LIST(...),
    ''' and the functions of reports, written as their forms (Forms).
    ''' </summary>
    Friend Module ExpressionFunctions

        Private Function Num(v As Object) As Double
            If ExpressionNode.IsNull(v) Then Return 0
            If TypeOf v Is String Then
                Dim d As Double
                If Double.TryParse(CStr(v), NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
                Throw New SydadexException($"{Language.Literals.ThereIsASyntaxError} {v}")
            End If
            Return Convert.ToDouble(v, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' A date function never falls back to a default date: a value that ExpressionNode.TryDate
        ''' rejects stops the evaluation with a syntax error showing its text.
        ''' </summary>
        Private Function DateOf(v As Object) As Date
            Dim d As Date
            If Not ExpressionNode.TryDate(v, d) Then Throw New SydadexException($"{Language.Literals.ThereIsASyntaxError} {ExpressionNode.ToText(v)}")
            Return d
        End Function

        ''' <summary>
        ''' The part is compared upper-cased, so "yy", "YY" and "yyyy" all pick the year. QUARTER
        ''' maps months 1-3 to 1 and so on: month 8 gives (8 - 1) \ 3 + 1 = 3. WEEKDAY counts from
        ''' Sunday as 1 through Saturday as 7, because DayOfWeek numbers Sunday as 0.
        ''' </summary>
        Private Function DatePart(part As String, d As Date) As Integer
            Select Case part.ToUpperInvariant
                Case "YEAR", "YY", "YYYY" : Return d.Year
                Case "QUARTER", "QQ", "Q" : Return (d.Month - 1) \ 3 + 1
                Case "MONTH", "MM", "M" : Return d.Month
                Case "DAYOFYEAR", "DY", "Y" : Return d.DayOfYear
                Case "DAY", "DD", "D" : Return d.Day
                Case "WEEKDAY", "DW" : Return CInt(d.DayOfWeek) + 1
                ' Weeks start on Sunday and week 1 is the one holding the first of January, so
                ' when the year opens on a Saturday, the next day already falls in week 2.
                Case "WEEK", "WK", "WW" : Return CultureInfo.InvariantCulture.Calendar.GetWeekOfYear(d, CalendarWeekRule.FirstDay, DayOfWeek.Sunday)
                Case "HOUR", "HH" : Return d.Hour
                Case "MINUTE", "MI", "N" : Return d.Minute
                Case "SECOND", "SS", "S" : Return d.Second
                Case Else : Throw New SydadexException($"{Language.Literals.ThereIsASyntaxError} {part}")
            End Select
        End Function

        ''' <summary>
        ''' Years, quarters and months move by whole units, with CInt rounding halves to even (2.5
        ''' becomes 2), and AddMonths clamps to the month's end. Days, hours, minutes and seconds
        ''' keep the fraction: DATEADD(day, 1.5, d) moves 36 hours.
        ''' </summary>
        Private Function DateAdd(part As String, n As Double, d As Date) As Date
            Select Case part.ToUpperInvariant
                Case "YEAR", "YY", "YYYY" : Return d.AddYears(CInt(n))
                Case "QUARTER", "QQ", "Q" : Return d.AddMonths(CInt(n) * 3)
                Case "MONTH", "MM", "M" : Return d.AddMonths(CInt(n))
                Case "DAY", "DD", "D", "DAYOFYEAR", "DY", "Y", "WEEKDAY", "DW" : Return d.AddDays(n)
                Case "WEEK", "WK", "WW" : Return d.AddDays(7 * n)
                Case "HOUR", "HH" : Return d.AddHours(n)
                Case "MINUTE", "MI", "N" : Return d.AddMinutes(n)
                Case "SECOND", "SS", "S" : Return d.AddSeconds(n)
                Case Else : Throw New SydadexException($"{Language.Literals.ThereIsASyntaxError} {part}")
            End Select
        End Function

        ''' <summary>
        ''' Counts the boundaries crossed between a and b rather than whole intervals elapsed, so
        ''' the last day of one year to the first day of the next is 1 year. The result is negative
        ''' when b is before a.
        ''' </summary>
        Private Function DateDiff(part As String, a As Date, b As Date) As Long
            Select Case part.ToUpperInvariant
                Case "YEAR", "YY", "YYYY" : Return b.Year - a.Year
                ' Quarter indexes are 0 to 3. From month 11 (index 3) to month 2 of the next year
                ' (index 0), the result is 1 * 4 + (0 - 3) = 1.
                Case "QUARTER", "QQ", "Q" : Return (b.Year - a.Year) * 4 + ((b.Month - 1) \ 3 - (a.Month - 1) \ 3)
                Case "MONTH", "MM", "M" : Return (b.Year - a.Year) * 12 + b.Month - a.Month
                ' Only the calendar days count, so the time of day never changes the result.
                Case "DAY", "DD", "D", "DAYOFYEAR", "DY", "Y" : Return CLng((b.Date - a.Date).TotalDays)
                ' Each date is moved back to the Sunday of its week, and those Sundays are
                ' compared. A Saturday to the following Sunday gives 1, and a Sunday to the
                ' Saturday after it gives 0.
                Case "WEEK", "WK", "WW" : Return CLng(Math.Floor((b.Date.AddDays(-CInt(b.DayOfWeek)) - a.Date.AddDays(-CInt(a.DayOfWeek))).TotalDays / 7))
                ' Both instants are cut down to whole hours before subtracting, so 10:59 to 11:01
                ' is 1 hour, while 11:01 to 11:59 is 0.
                Case "HOUR", "HH" : Return b.Ticks \ TimeSpan.TicksPerHour - a.Ticks \ TimeSpan.TicksPerHour
                Case "MINUTE", "MI", "N" : Return b.Ticks \ TimeSpan.TicksPerMinute - a.Ticks \ TimeSpan.TicksPerMinute
                Case "SECOND", "SS", "S" : Return b.Ticks \ TimeSpan.TicksPerSecond - a.Ticks \ TimeSpan.TicksPerSecond
                Case Else : Throw New SydadexException($"{Language.Literals.ThereIsASyntaxError} {part}")
            End Select
        End Function

        ''' <summary>A date part written as a name (DATEADD(day, ...)) or as text.</summary>
        Private Function PartName(n As ExpressionNode) As String
            ' The part is never evaluated as an expression. A bare name such as day or t.day gives
            ' its last part, and any other node gives the text of its constant, as in 'day'.
            If n.Kind = ExpressionNode.NodeKind.Name Then Return n.Parts.Last
            Return ExpressionNode.ToText(n.Constant)
        End Function

        ''' <summary>
        ''' Null stays null. The type name is lower-cased and anything from its first parenthesis on
        ''' is dropped rather than applied, so DECIMAL(10,2) is cast as plain decimal. Unlisted
        ''' names such as varchar fall to text.
        ''' </summary>
        Private Function CastTo(v As Object, typeName As String) As Object
            If ExpressionNode.IsNull(v) Then Return Nothing
            Dim t = typeName.ToLowerInvariant
            Dim p = t.IndexOf("("c)
            If p > 0 Then t = t.Substring(0, p).Trim
            Select Case t
                ' Integer casts truncate toward zero: 2.9 gives 2 and -2.9 gives -2. A value
                ' outside the Integer range makes CInt throw.
                Case "int", "integer", "smallint", "tinyint", "int2", "int4" : Return CInt(Math.Truncate(Num(v)))
                Case "bigint", "int8" : Return CLng(Math.Truncate(Num(v)))
                Case "decimal", "numeric", "money", "smallmoney" : Return CDec(Num(v))
                Case "float", "real", "float4", "float8", "double precision" : Return Num(v)
                Case "bit", "boolean", "bool" : Return ExpressionNode.ToBool(v)
                Case "date" : Return DateOf(v).Date
                Case "datetime", "datetime2", "smalldatetime", "datetimeoffset", "timestamp", "timestamptz" : Return DateOf(v)
                Case Else : Return ExpressionNode.ToText(v)
            End Select
        End Function

        ''' <summary>
        ''' The functions of reports and filters (name/arguments), as the operators every database
        ''' knows write them: so they are evaluated, and so they reach SQL. IF(condition) is its truth.
        ''' Those of calculated columns over the rows of the result (pct(x), rank(ORDER BY x) ...) are
        ''' window functions (OVER), which only the database answers.
        ''' </summary>
        Private ReadOnly Forms As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"COUNTDISTINCT/2", "COUNT(DISTINCT {0})"},
            {"ADDITION/2", "{0} + {1}"}, {"SUBSTRACTION/2", "{0} - {1}"}, {"DIVIDE/2", "1.0 * {0} / NULLIF({1}, 0)"},
            {"PCT/2", "1.0 * ({0} - {1}) / NULLIF({1}, 0)"}, {"PCTVARIANCE/2", "1.0 * ({0} - {1}) / NULLIF({1}, 0)"},
            {"ZEROIFNULL/1", "COALESCE({0}, 0)"}, {"IF/1", "CASE WHEN {0} THEN TRUE ELSE FALSE END"}, {"IIF/1", "CASE WHEN {0} THEN TRUE ELSE FALSE END"},
            {"PCT/1", "1.0 * {0} / NULLIF(SUM({0}) OVER (), 0)"}, {"MARGIN/2", "1.0 * ({0} - {1}) / NULLIF({0}, 0)"},
            {"RANK/0 ORDER BY", "RANK() OVER ({0})"}, {"PCTRANK/0 ORDER BY", "PERCENT_RANK() OVER ({0})"},
            {"QUANTILE/1 ORDER BY", "NTILE({0}) OVER ({1})"}, {"PERCENTILE/0 ORDER BY", "NTILE(100) OVER ({0})"},
            {"ABC/1", "CASE {0} WHEN 1 THEN 'A' WHEN 2 THEN 'B' WHEN 3 THEN 'C' END"},
            {"RUNNINGSUM/1 ORDER BY", "SUM({0}) OVER ({1} ROWS UNBOUNDED PRECEDING)"},
            {"RUNNINGPCT/1 ORDER BY", "1.0 * SUM({0}) OVER ({1} ROWS UNBOUNDED PRECEDING) / NULLIF(SUM({0}) OVER (), 0)"}}

        ''' <summary>
        ''' The LIKE pattern that each operator wraps around its value. The keys carry no NOT,
        ''' because WithForms strips "NOT " before looking the operator up.
        ''' </summary>
        Private ReadOnly LikeForms As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"CONTAINS", "CONCAT('%', {0}, '%')"}, {"STARTS WITH", "CONCAT({0}, '%')"}, {"ENDS WITH", "CONCAT('%', {0})"}}

        ''' <summary>
        ''' The key of a call in Forms: name/count of arguments, and ORDER BY when its last argument
        ''' is one (f(x ORDER BY y) is F/1 ORDER BY, its order the last of the form's arguments).
        ''' </summary>
        Private Function FormKey(name As String, args As List(Of ExpressionNode)) As String
            ' The ORDER BY test compares the operator case-sensitively. PCT(a, b) becomes "PCT/2",
            ' RANK(ORDER BY x) becomes "RANK/0 ORDER BY", and RUNNINGSUM(x ORDER BY y) becomes
            ' "RUNNINGSUM/1 ORDER BY".
            Dim ordered = args.Count > 0 AndAlso args.Last.Op = "ORDER BY"
            Return $"{name}/{args.Count + If(ordered, -1, 0)}{If(ordered, " ORDER BY", "")}"
        End Function

        ''' <summary>The expression with the functions of Forms written as their forms (itself when it has none).</summary>
        Friend Function WithForms(n As ExpressionNode) As ExpressionNode
            ' Children are rewritten first, so a form nested in another's argument is already
            ' expanded when its parent is filled in.
            If n Is Nothing Then Return Nothing
            Dim args = n.Args.Select(AddressOf WithForms).ToList
            Dim form As String = Nothing
            ' Each argument's SQL is wrapped in parentheses, except an ORDER BY clause, which is
            ' inserted as written; the whole text is also wrapped before being parsed again. This
            ' keeps precedence: ADDITION(a, b) * 2 becomes ((a) + (b)) * 2, not a + b * 2, and
            ' DIVIDE(a, b) becomes (1.0 * (a) / NULLIF((b), 0)).
            If n.Kind = ExpressionNode.NodeKind.Function AndAlso Forms.TryGetValue(FormKey(n.Op, args), form) Then Return ExpressionParser.Parse("(" & String.Format(form, args.Select(Function(x) If(x.Op = "ORDER BY", x.SydadexSql, $"({x.SydadexSql})")).ToArray) & ")")
            ' x [NOT] CONTAINS / STARTS WITH / ENDS WITH (v, ...) as every database writes it: x LIKE the value within % for any of the values.
            If n.Kind = ExpressionNode.NodeKind.Binary AndAlso LikeForms.TryGetValue(n.Op.Replace("NOT ", ""), form) Then
                ' A list on the right gives one LIKE per item. x CONTAINS ('a', 'b') becomes ((x)
                ' LIKE CONCAT('%', 'a', '%') OR (x) LIKE CONCAT('%', 'b', '%')), and NOT negates
                ' the whole disjunction.
                Dim values = If(args(1).Kind = ExpressionNode.NodeKind.List, args(1).Args, New List(Of ExpressionNode) From {args(1)})
                Dim likes = values.Select(Function(v) $"({args(0).SydadexSql}) LIKE {String.Format(form, v.SydadexSql)}")
                Return ExpressionParser.Parse($"{If(n.Op.StartsWith("NOT "), "NOT ", "")}({String.Join(" OR ", likes)})")
            End If
            ' When the rewritten children equal the originals, the node itself is returned. The
            ' text overload relies on getting the same object back to keep the caller's text
            ' untouched.
            If args.SequenceEqual(n.Args) Then Return n
            Return New ExpressionNode With {.Kind = n.Kind, .Op = n.Op, .Name = n.Name, .Parts = n.Parts, .Constant = n.Constant, .QueryText = n.QueryText, .Catalog = n.Catalog, .Args = args}
        End Function

        ''' <summary>The text with the functions of Forms written as their forms (as it is when it has none or does not parse).</summary>
        Friend Function WithForms(sql As String) As String
            ' A text that does not give an ExpressionNode becomes Nothing here, and
            ' WithForms(Nothing) returns Nothing, so such text passes through unchanged.
            Dim n = TryCast(sql.TryToExpression, ExpressionNode)
            Dim w = WithForms(n)
            Return If(w Is n, sql, w.SydadexSql)
        End Function

        ''' <summary>
        ''' Evaluates one function call node over the variables, the query runner and the current
        ''' row. Nested evaluations go one level deeper in depth.
        ''' </summary>
        Public Function Invoke(node As ExpressionNode, dic As ExpressionDictionary, q As Func(Of ISydadexConsulta, DataTable), row As DataRow, depth As Integer) As Object
            Dim name = node.Op.ToUpperInvariant
            Dim a = node.Args
            Dim known As New Dictionary(Of Integer, Object)
            ' Arguments are evaluated lazily, each at most once, and reading past the last one
            ' gives Nothing. So IIF evaluates only the branch it picks, COALESCE stops at the
            ' first non-null, and IIF(c, x) is null when c is false.
            Dim ev As Func(Of Integer, Object) = Function(i)
                                                     If Not known.ContainsKey(i) Then
                                                         known(i) = If(i < a.Count, a(i).EvaluateCell(dic, q, row, depth + 1), Nothing)
                                                     End If
                                                     Return known(i)
                                                 End Function
            ' A date, number or text function of NULL is NULL, as in SQL: YEAR(NULL), DATEADD(day, 1, NULL), ROUND(NULL, 0) (each argument read once).
            If {"YEAR", "MONTH", "DAY", "EOMONTH", "DATEPART", "DATEADD", "DATEDIFF", "DATEFROMPARTS", "ABS", "ROUND", "FLOOR", "CEILING", "CEIL", "POWER",
                "SQRT", "SIGN", "UPPER", "UCASE", "LOWER", "LCASE", "LEN", "LENGTH", "LTRIM", "RTRIM", "TRIM", "LEFT", "RIGHT", "SUBSTRING", "SUBSTR", "MID",
                "REPLACE", "CHARINDEX", "REPLICATE", "REVERSE", "STR"}.Contains(name) AndAlso
               Enumerable.Range(0, a.Count).Skip(If({"DATEPART", "DATEADD", "DATEDIFF"}.Contains(name), 1, 0)).
                   Any(Function(i) ExpressionNode.IsNull(ev(i))) Then Return Nothing
            ' The first argument of DATEPART, DATEADD and DATEDIFF escaped the null check above
            ' because it is a part name, read by PartName and never evaluated.
            Select Case name
                Case "NAMEOF"
                    ' NAMEOF never evaluates its argument. NAMEOF(t.col) gives "col", and
                    ' NAMEOF(@v) gives "v". For a call, each argument is named recursively and the
                    ' names are joined by ": ", so NAMEOF(SUM(t.x)) gives "SUM(x)".
                    Dim x = a.FirstOrDefault
                    If x Is Nothing Then Return String.Empty
                    If x.Kind = ExpressionNode.NodeKind.Name Then Return x.Parts.Last
                    If x.Kind = ExpressionNode.NodeKind.Variable Then Return x.Name.TrimStart("@"c)
                    If x.Kind = ExpressionNode.NodeKind.Function AndAlso x.Args.Count > 0 Then Return $"{x.Op}({String.Join(": ", x.Args.Select(Function(y) Invoke(New ExpressionNode With {.Kind = ExpressionNode.NodeKind.Function, .Op = "NAMEOF", .Args = New List(Of ExpressionNode) From {y}}, dic, q, row, depth + 1)))})"
                    Return x.SydadexSql
                Case "VALUEOF" : Return ev(0)
                Case "IIF", "IF"
                    ' With one argument IIF returns the condition's truth, matching the IF/1 and
                    ' IIF/1 forms.
                    If a.Count = 1 Then Return ExpressionNode.ToBool(ev(0))
                    Return If(ExpressionNode.ToBool(ev(0)), ev(1), ev(2))
                Case "ISNULL", "IFNULL", "NVL", "COALESCE"
                    For i = 0 To a.Count - 1
                        Dim v = ev(i)
                        If Not ExpressionNode.IsNull(v) Then Return v
                    Next
                    Return Nothing
                Case "NULLIF"
                    Dim v = ev(0)
                    ' The value is read once, and the result is null when it equals the second
                    ' argument.
                    Return If(ExpressionNode.ValuesEqual(v, ev(1)), Nothing, v)
                Case "CONCAT"
                    Return String.Concat(Enumerable.Range(0, a.Count).Select(Function(i) ExpressionNode.ToText(ev(i))))
                Case "CONCAT_WS"
                    ' The first argument is the separator and null parts are skipped:
                    ' CONCAT_WS('-', 'a', NULL, 'b') gives "a-b". Math.Max keeps a call without
                    ' arguments from building a negative range.
                    Return String.Join(ExpressionNode.ToText(ev(0)), Enumerable.Range(1, Math.Max(0, a.Count - 1)).Select(Function(i) ev(i)).Where(Function(v) Not ExpressionNode.IsNull(v)).Select(Function(v) ExpressionNode.ToText(v)))
                Case "UPPER", "UCASE" : Return ExpressionNode.ToText(ev(0)).ToUpperInvariant
                Case "LOWER", "LCASE" : Return ExpressionNode.ToText(ev(0)).ToLowerInvariant
                ' Trailing spaces are not counted: LEN('ab  ') is 2.
                Case "LEN", "LENGTH" : Return ExpressionNode.ToText(ev(0)).TrimEnd.Length
                Case "LTRIM" : Return ExpressionNode.ToText(ev(0)).TrimStart
                Case "RTRIM" : Return ExpressionNode.ToText(ev(0)).TrimEnd
                Case "TRIM" : Return ExpressionNode.ToText(ev(0)).Trim
                Case "LEFT"
                    Dim s = ExpressionNode.ToText(ev(0))
                    ' The count is clamped to the text: LEFT('abc', 5) gives "abc", and
                    ' LEFT('abc', -1) gives "".
                    Return s.Substring(0, Math.Max(0, Math.Min(s.Length, CInt(Num(ev(1))))))
                Case "RIGHT"
                    Dim s = ExpressionNode.ToText(ev(0))
                    ' The count is clamped the same way as LEFT, then taken from the end:
                    ' RIGHT('abc', 2) gives "bc".
                    Dim n = Math.Max(0, Math.Min(s.Length, CInt(Num(ev(1)))))
                    Return s.Substring(s.Length - n)
                Case "SUBSTRING", "SUBSTR", "MID"
                    Dim s = ExpressionNode.ToText(ev(0))
                    Dim first = CInt(Num(ev(1)))
                    Dim start = Math.Max(1, first)
                    ' The length counts from the start written, before the text: SUBSTRING('abc', 0, 2) is 'a'.
                    Dim len = If(a.Count > 2, CInt(Num(ev(2))) + first - start, s.Length)
                    If start > s.Length Then Return String.Empty
                    ' SUBSTRING('abcdef', 2, 3) gives "bcd". Without a length the rest of the text
                    ' is returned, and a start past the end gives "".
                    Return s.Substring(start - 1, Math.Max(0, Math.Min(len, s.Length - start + 1)))
                Case "REPLACE"
                    Dim s = ExpressionNode.ToText(ev(0)), x = ExpressionNode.ToText(ev(1))
                    ' An empty search text returns the text unchanged, since String.Replace does
                    ' not accept an empty old value. Matches ignore case.
                    Return If(x = "", s, s.Replace(x, ExpressionNode.ToText(ev(2)), StringComparison.OrdinalIgnoreCase))
                Case "CHARINDEX"
                    ' The result is 1-based and 0 when nothing is found, because IndexOf's -1 plus
                    ' 1 is 0: CHARINDEX('b', 'abc') is 2. A start below 1 counts as 1, and one
                    ' past the end returns 0 before IndexOf is reached.
                    Dim start = If(a.Count > 2, Math.Max(1, CInt(Num(ev(2)))), 1)
                    Dim s = ExpressionNode.ToText(ev(1))
                    If start > s.Length + 1 Then Return 0
                    Return s.IndexOf(ExpressionNode.ToText(ev(0)), start - 1, StringComparison.OrdinalIgnoreCase) + 1
                Case "REPLICATE" : Return String.Concat(Enumerable.Repeat(ExpressionNode.ToText(ev(0)), Math.Max(0, CInt(Num(ev(1))))))
                Case "REVERSE" : Return New String(ExpressionNode.ToText(ev(0)).Reverse.ToArray)
                Case "STR", "TOSTRING" : Return ExpressionNode.ToText(ev(0))
                Case "FORMAT"
                    Dim v = ev(0)
                    ' The optional third argument names the culture. Without it the current
                    ' culture is used, and values that are not IFormattable come back as plain
                    ' text.
                    Dim culture = If(a.Count > 2, CultureInfo.GetCultureInfo(ExpressionNode.ToText(ev(2))), CultureInfo.CurrentCulture)
                    If TypeOf v Is IFormattable Then Return DirectCast(v, IFormattable).ToString(ExpressionNode.ToText(ev(1)), culture)
                    Return ExpressionNode.ToText(v)
                ' The clock is read on each evaluation, so two calls in one expression can differ.
                Case "GETDATE", "NOW", "CURRENT_TIMESTAMP", "SYSDATETIME" : Return Date.Now
                Case "GETUTCDATE", "SYSUTCDATETIME" : Return Date.UtcNow
                Case "TODAY" : Return Date.Today
                Case "YEAR" : Return DateOf(ev(0)).Year
                Case "MONTH" : Return DateOf(ev(0)).Month
                Case "DAY" : Return DateOf(ev(0)).Day
                Case "DATEPART" : Return DatePart(PartName(a(0)), DateOf(ev(1)))
                Case "DATEADD" : Return DateAdd(PartName(a(0)), Num(ev(1)), DateOf(ev(2)))
                Case "DATEDIFF" : Return DateDiff(PartName(a(0)), DateOf(ev(1)), DateOf(ev(2)))
                ' An impossible date, such as month 13, makes the Date constructor throw.
                Case "DATEFROMPARTS" : Return New Date(CInt(Num(ev(0))), CInt(Num(ev(1))), CInt(Num(ev(2))))
                Case "EOMONTH"
                    Dim d = DateOf(ev(0))
                    ' Takes the first of the month, adds 1 + offset months, then steps back one
                    ' day. With month 1 and offset 1 this gives the first of month 3 minus a day,
                    ' the last day of month 2.
                    Return New Date(d.Year, d.Month, 1).AddMonths(1 + If(a.Count > 1, CInt(Num(ev(1))), 0)).AddDays(-1)
                ' The type is the evaluated second argument. ExpressionAtomization writes AVG as
                ' CAST(SUM, 'float') with a constant, which reaches the float case.
                Case "CAST" : Return CastTo(ev(0), ExpressionNode.ToText(ev(1)))
                ' CONVERT(type, value): the type is a bare name, the name of a call (varchar(10)
                ' parses as one), or else the evaluated text.
                Case "CONVERT" : Return CastTo(ev(1), If(a(0).Kind = ExpressionNode.NodeKind.Name, a(0).Parts.Last,
                                                         If(a(0).Kind = ExpressionNode.NodeKind.Function, a(0).Op, ExpressionNode.ToText(ev(0)))))
                Case "ABS" : Return Math.Abs(Num(ev(0)))
                Case "ROUND"
                    ' A decimal is rounded as a decimal: ROUND(1.005, 2) is 1.01; negative digits round to tens, hundreds ...: ROUND(1234, -2) is 1200.
                    Dim v = ev(0)
                    Dim n = If(a.Count > 1, CInt(Num(ev(1))), 0)
                    ' Negative digits divide by a power of ten, round to 0 digits, and multiply
                    ' back. ROUND(1234, -2) uses f = 100: 12.34 rounds to 12, and 12 * 100 gives
                    ' 1200.
                    Dim f = If(n < 0, CDec(Math.Pow(10, -n)), 1D)
                    If TypeOf v Is Decimal Then Return Math.Round(CDec(v) / f, Math.Max(n, 0), MidpointRounding.AwayFromZero) * f
                    Return Math.Round(Num(v) / f, Math.Max(n, 0), MidpointRounding.AwayFromZero) * f
                Case "FLOOR" : Return Math.Floor(Num(ev(0)))
                Case "CEILING", "CEIL" : Return Math.Ceiling(Num(ev(0)))
                Case "POWER" : Return Math.Pow(Num(ev(0)), Num(ev(1)))
                Case "SQRT" : Return Math.Sqrt(Num(ev(0)))
                Case "SIGN" : Return Math.Sign(Num(ev(0)))
                ' Returns the Integer 1 or 0, testing with the same invariant parse as Num.
                Case "ISNUMERIC" : Return If(Double.TryParse(ExpressionNode.ToText(ev(0)), NumberStyles.Float, CultureInfo.InvariantCulture, Nothing), 1, 0)
                Case "NEWID" : Return Guid.NewGuid.ToString
                ' FILE and DIRECTORY return FileInfo and DirectoryInfo objects for the path as
                ' written, and relative paths resolve as those classes resolve them.
                Case "FILE" : Return New IO.FileInfo(ExpressionNode.ToText(ev(0)))
                Case "DIRECTORY" : Return New IO.DirectoryInfo(ExpressionNode.ToText(ev(0)))
                Case "LIST" : Return Enumerable.Range(0, a.Count).Select(Function(i) ev(i)).ToList
                Case "MIN", "MAX", "SUM", "AVG", "COUNT"
                    ' Over a list value; in a query these are the database's own.
                    Dim values = Enumerable.Range(0, a.Count).Select(Function(i) ev(i)).
                        SelectMany(Function(v) If(TypeOf v Is IEnumerable AndAlso Not TypeOf v Is String, DirectCast(v, IEnumerable).Cast(Of Object), {v})).
                        Where(Function(v) Not ExpressionNode.IsNull(v)).ToList
                    Select Case name
                        ' COUNT DISTINCT is recognised by the node's Name. Over no values, SUM
                        ' gives 0, AVG null and MIN/MAX Nothing.
                        Case "COUNT" : Return If(node.Name = "DISTINCT", values.Distinct.Count, values.Count)
                        Case "SUM" : Return values.Sum(Function(v) Num(v))
                        Case "AVG" : Return If(values.Count = 0, Nothing, CObj(values.Average(Function(v) Num(v))))
                        ' MIN and MAX order by ExpressionNode.Compare, so mixed types follow its
                        ' rules rather than the default comparer's.
                        Case "MIN" : Return values.OrderBy(Function(v) v, Comparer(Of Object).Create(AddressOf ExpressionNode.Compare)).FirstOrDefault
                        Case Else : Return values.OrderBy(Function(v) v, Comparer(Of Object).Create(AddressOf ExpressionNode.Compare)).LastOrDefault
                    End Select
                Case Else
                    ' A report function known only as a form, such as PCT(a, b), is rewritten and
                    ' then evaluated. Any other name is a syntax error naming the function.
                    If Forms.ContainsKey(FormKey(name, a)) Then Return WithForms(node).Evaluate(dic, q, row, depth + 1)
                    Throw New SydadexException($"{Language.Literals.ThereIsASyntaxError} {node.Op}()")
            End Select
        End Function
    End Module
End Namespace
