Imports System.Text.RegularExpressions
Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' CREATE TABLE [IF NOT EXISTS] name (columns and constraints). A column may be marked
    ''' BUSINESS KEY: T-SQL gets a UNIQUE constraint over the marked columns instead.
    ''' CREATE OR ALTER TABLE creates the table when missing, else adds the columns it lacks but
    ''' its primary key. The type autoincrement stands for an identity column's.
    ''' </summary>
    Public Class CreateTableStatement
        Inherits ScriptNode
        Implements ICreateTable

        ''' <summary>
        ''' In TranspileText, for dialects other than ANSI, this turns IF NOT EXISTS into an
        ''' OBJECT_ID guard line.
        ''' </summary>
        Public Property IfNotExists As Boolean
        ''' <summary>
        ''' ReadColumn fills this in source order. A table constraint can only mark columns already
        ''' listed here.
        ''' </summary>
        Public ReadOnly Property ColumnDefinitions As New List(Of ColumnDefinition)
        ''' <summary>
        ''' Holds both column-level REFERENCES and table-level FOREIGN KEY constraints, in the order
        ''' they were read.
        ''' </summary>
        Public ReadOnly Property ForeignKeys As New List(Of ForeignConstraint)
        ''' <summary>Each column's text as written but its BUSINESS KEY, for the ADD of CREATE OR ALTER.</summary>
        Private ReadOnly ColumnTexts As New Dictionary(Of ColumnDefinition, String)
        ''' <summary>Where each column's BUSINESS KEY stands in Source, the blanks before it included, and its length.</summary>
        Private ReadOnly BusinessKeyWords As New Dictionary(Of Integer, Integer)
        ''' <summary>Where the last column or constraint ends in Source, before any comment after it.</summary>
        Private DefinitionsEnd As Integer

        Public ReadOnly Property OrAlter As Boolean
            Get
                ' The test runs on the statement text and needs a blank after ALTER, so only the
                ' CREATE OR ALTER form matches.
                Return Regex.IsMatch(Text, "^CREATE\s+OR\s+ALTER\s", RegexOptions.IgnoreCase)
            End Get
        End Property

        Public ReadOnly Property Columns As IEnumerable(Of IColumn) Implements ICreateTable.Columns
            Get
                Return ColumnDefinitions
            End Get
        End Property

        ''' <summary>
        ''' A fact table is named so (Fact..., Fct..., Hecho...) or lives in a fact schema.
        ''' </summary>
        Public ReadOnly Property IsFactTable As Boolean Implements ICreateTable.IsFactTable
            Get
                ' When Main is missing both strings are empty, so neither pattern matches and the
                ' result is False. The name is tested by prefix (FactSales, fct_x); the schema
                ' must be exactly fact, facts or hechos.
                Dim n = If(Main?.Name, String.Empty)
                Dim s = If(Main?.Schema, String.Empty)
                Return Regex.IsMatch(n, "^(fact|fct|hecho)", RegexOptions.IgnoreCase) OrElse
                       Regex.IsMatch(s, "^(fact|facts|hechos)$", RegexOptions.IgnoreCase)
            End Get
        End Property

        Public Function ForeignTables() As IEnumerable(Of String) Implements ICreateTable.ForeignTables
            ' Keys without a table are skipped, and full names that differ only by case count
            ' once.
            Return ForeignKeys.Where(Function(f) f.Table IsNot Nothing).Select(Function(f) f.Table.FullName).Distinct(StringComparer.OrdinalIgnoreCase).ToList
        End Function

        ''' <summary>
        ''' Each part holds the tokens of one comma-separated definition. DefinitionsEnd is left at
        ''' the end of the last non-empty part. A part that starts with a constraint keyword is a
        ''' table constraint; anything else is a column whose name is its first token.
        ''' </summary>
        Friend Sub ReadDefinitions(parts As List(Of List(Of SqlToken)))
            For Each part In parts
                If part.Count = 0 Then Continue For
                DefinitionsEnd = part.Last.End
                Dim first = part(0)
                If first.IsWord("CONSTRAINT", "PRIMARY", "FOREIGN", "UNIQUE", "INDEX", "CHECK", "PERIOD") Then
                    ReadTableConstraint(part)
                Else
                    ReadColumn(part)
                End If
            Next
        End Sub

        ''' <summary>
        ''' If i is not on an opening parenthesis, this returns an empty list and leaves i
        ''' unchanged. Otherwise it collects the names up to the closing parenthesis and leaves i
        ''' one past it: tokens ( a , b ) read from i = 0 give [a, b] with i = 5.
        ''' </summary>
        Private Shared Function ParenNames(part As List(Of SqlToken), ByRef i As Integer) As List(Of String)
            Dim result As New List(Of String)
            If i >= part.Count OrElse Not part(i).IsSymbol("(") Then Return result
            i += 1
            While i < part.Count AndAlso Not part(i).IsSymbol(")")
                If part(i).IsName Then result.Add(Identifier.Unbracket(part(i).Text))
                i += 1
            End While
            i += 1
            Return result
        End Function

        ''' <summary>
        ''' Reads a dotted table name, its column list, then any ON clauses. Only the ON DELETE rule
        ''' is stored; the words of other ON clauses are passed over.
        ''' </summary>
        Private Shared Function ReadReference(part As List(Of SqlToken), ByRef i As Integer) As ForeignConstraint
            ' i is on REFERENCES
            i += 1
            Dim names As New List(Of String)
            While i < part.Count AndAlso part(i).IsName
                names.Add(part(i).Text) : i += 1
                ' The name ends at the first part not followed by a dot, so schema.table gives two
                ' parts.
                If i < part.Count AndAlso part(i).IsSymbol(".") Then i += 1 Else Exit While
            End While
            Dim fk As New ForeignConstraint With {.Table = New Identifier(names)}
            fk.TableColumns.AddRange(ParenNames(part, i))
            While i + 1 < part.Count AndAlso part(i).IsWord("ON")
                Dim isDelete = part(i + 1).IsWord("DELETE")
                i += 2
                Dim rule As New List(Of String)
                ' Rule words are gathered upper-cased, so ON DELETE SET NULL gives SET NULL. Any
                ' other combination leaves OnDelete as it was.
                While i < part.Count AndAlso part(i).IsWord("CASCADE", "NO", "ACTION", "SET", "NULL", "DEFAULT")
                    rule.Add(part(i).Upper) : i += 1
                End While
                If isDelete Then
                    Select Case String.Join(" ", rule)
                        Case "CASCADE" : fk.OnDelete = OnDeleteOptions.Cascada
                        Case "NO ACTION" : fk.OnDelete = OnDeleteOptions.SinAccion
                        Case "SET NULL" : fk.OnDelete = OnDeleteOptions.EstablecerNull
                        Case "SET DEFAULT" : fk.OnDelete = OnDeleteOptions.EstablecerDefault
                    End Select
                End If
            End While
            Return fk
        End Function

        Private Sub ReadTableConstraint(part As List(Of SqlToken))
            Dim i = 0
            Dim name As String = Nothing
            ' The CONSTRAINT name is optional; after this step i points at the kind of constraint.
            If part(0).IsWord("CONSTRAINT") AndAlso part.Count > 1 Then name = Identifier.Unbracket(part(1).Text) : i = 2
            If i >= part.Count Then Return
            If part(i).IsWord("PRIMARY") Then
                ' Skips the two words PRIMARY KEY, then any CLUSTERED or NONCLUSTERED.
                i += 2
                While i < part.Count AndAlso part(i).IsWord("CLUSTERED", "NONCLUSTERED") : i += 1 : End While
                ' A column defined after the constraint is not in ColumnDefinitions yet, so it is
                ' not marked.
                For Each c In ParenNames(part, i)
                    Dim col = ColumnDefinitions.FirstOrDefault(Function(x) x.ColumnName.Equals(c, StringComparison.OrdinalIgnoreCase))
                    If col IsNot Nothing Then col.PrimaryKey = True
                Next
            ElseIf part(i).IsWord("FOREIGN") Then
                ' Skips FOREIGN KEY. The local columns come before REFERENCES.
                i += 2
                Dim cols = ParenNames(part, i)
                If i < part.Count AndAlso part(i).IsWord("REFERENCES") Then
                    Dim fk = ReadReference(part, i)
                    fk.ConstraintName = name
                    fk.Columns.AddRange(cols)
                    ForeignKeys.Add(fk)
                    ' Only a single-column key is also attached to its column, and never over a
                    ' REFERENCES the column already has.
                    If cols.Count = 1 Then
                        Dim col = ColumnDefinitions.FirstOrDefault(Function(x) x.ColumnName.Equals(cols(0), StringComparison.OrdinalIgnoreCase))
                        If col IsNot Nothing AndAlso col.Reference Is Nothing Then col.Reference = fk
                    End If
                End If
            ElseIf part(i).IsWord("UNIQUE") Then
                i += 1
                While i < part.Count AndAlso part(i).IsWord("CLUSTERED", "NONCLUSTERED") : i += 1 : End While
                Dim cols = ParenNames(part, i)
                ' A UNIQUE over several columns marks none of them, since no single column is
                ' unique by itself.
                If cols.Count = 1 Then
                    Dim col = ColumnDefinitions.FirstOrDefault(Function(x) x.ColumnName.Equals(cols(0), StringComparison.OrdinalIgnoreCase))
                    If col IsNot Nothing Then col.Unique = True
                End If
            End If
        End Sub

        Private Sub ReadColumn(part As List(Of SqlToken))
            Dim col As New ColumnDefinition With {.ColumnName = Identifier.Unbracket(part(0).Text)}
            ' Keeps the column's full written text for the ADD of CREATE OR ALTER; the BUSINESS
            ' KEY words are cut out of it further on.
            ColumnTexts(col) = Source.Substring(part(0).Start, part.Last.End - part(0).Start)
            Dim i = 1
            ' A computed column takes everything after AS as its expression, and no other options
            ' are read.
            If i < part.Count AndAlso part(i).IsWord("AS") Then
                Dim exprStart = part(i + 1).Start
                Dim exprEnd = part.Last.End
                col.Computed = ExtensionesDeIExpression.AsExpression(Source.Substring(exprStart, exprEnd - exprStart).ToExpression)
                ColumnDefinitions.Add(col)
                Return
            End If
            Dim typeStart = i
            ' The type runs up to the first option keyword. Parenthesized arguments are skipped as
            ' a whole, so decimal(10, 2) stays one type.
            While i < part.Count AndAlso Not part(i).IsWord("NULL", "NOT", "PRIMARY", "UNIQUE", "IDENTITY", "DEFAULT", "REFERENCES", "CONSTRAINT", "COLLATE", "BUSINESS", "CHECK", "FOREIGN", "ROWGUIDCOL", "SPARSE")
                If part(i).IsSymbol("(") Then
                    Dim depth = 0
                    Do
                        If part(i).IsSymbol("(") Then depth += 1
                        If part(i).IsSymbol(")") Then depth -= 1
                        i += 1
                    Loop While depth > 0 AndAlso i < part.Count
                Else
                    i += 1
                End If
            End While
            ' The type is copied from Source so its spacing is kept. With no type tokens, DataType
            ' stays unset.
            If i > typeStart Then col.DataType = Source.Substring(part(typeStart).Start, part(i - 1).End - part(typeStart).Start)
            While i < part.Count
                Dim tk = part(i)
                If tk.IsWord("NOT") AndAlso i + 1 < part.Count AndAlso part(i + 1).IsWord("NULL") Then
                    col.NotNull = True : i += 2
                ElseIf tk.IsWord("NULL") Then
                    col.NotNull = False : i += 1
                ElseIf tk.IsWord("PRIMARY") Then
                    ' Skips PRIMARY KEY. CLUSTERED is checked here but not consumed; the CLUSTERED
                    ' branch consumes it on the next pass.
                    col.PrimaryKey = True : i += 2
                    If i < part.Count AndAlso part(i).IsWord("CLUSTERED") Then col.Clustered = True
                ElseIf tk.IsWord("UNIQUE") Then
                    col.Unique = True : i += 1
                ElseIf tk.IsWord("CLUSTERED") Then
                    col.Clustered = True : i += 1
                ElseIf tk.IsWord("BUSINESS") AndAlso i + 1 < part.Count AndAlso part(i + 1).IsWord("KEY") Then
                    Dim written = ColumnTexts(col)
                    ' Cuts the words and the blanks before them, counting back from the end of the
                    ' text. For Code int BUSINESS KEY, the tokens end at 4, 8, 17 and 21, so
                    ' Remove(21 - 13, 13) leaves Code int.
                    ColumnTexts(col) = written.Remove(written.Length - (part.Last.End - part(i - 1).End), part(i + 1).End - part(i - 1).End)
                    ' Stores the same span by its Source offset, keyed by the end of the token
                    ' before BUSINESS, so TranspileText can cut it from the statement text as
                    ' well.
                    BusinessKeyWords(part(i - 1).End) = part(i + 1).End - part(i - 1).End
                    col.IsBusinessKey = True : i += 2
                ElseIf tk.IsWord("DEFAULT") AndAlso i + 1 < part.Count Then
                    ' The default is either one parenthesized group or one token that may be
                    ' followed by a parenthesized group, such as getdate(). Its text is copied
                    ' from Source.
                    i += 1
                    Dim s = part(i).Start
                    If part(i).IsSymbol("(") Then
                        Dim depth = 0
                        Do
                            If part(i).IsSymbol("(") Then depth += 1
                            If part(i).IsSymbol(")") Then depth -= 1
                            i += 1
                        Loop While depth > 0 AndAlso i < part.Count
                    Else
                        i += 1
                        If i < part.Count AndAlso part(i).IsSymbol("(") Then
                            Dim depth = 0
                            Do
                                If part(i).IsSymbol("(") Then depth += 1
                                If part(i).IsSymbol(")") Then depth -= 1
                                i += 1
                            Loop While depth > 0 AndAlso i < part.Count
                        End If
                    End If
                    col.Default = Source.Substring(s, part(i - 1).End - s)
                ElseIf tk.IsWord("REFERENCES") Then
                    ' ReadReference moves i past the whole reference clause.
                    Dim fk = ReadReference(part, i)
                    fk.Columns.Add(col.ColumnName)
                    col.Reference = fk
                    ForeignKeys.Add(fk)
                ElseIf tk.IsWord("COLLATE") AndAlso i + 1 < part.Count Then
                    col.Collation = part(i + 1).Text : i += 2
                Else
                    ' Any other word, such as IDENTITY, CHECK or SPARSE, is skipped one token at a
                    ' time, so its arguments are passed over without being read.
                    i += 1
                End If
            End While
            ColumnDefinitions.Add(col)
        End Sub

        Public Overrides Function Transpile(context As Object) As IEnumerable(Of String)
            ' CREATE OR ALTER emits the base statement, which TranspileText turns into a guarded
            ' create, followed by one guarded ADD for each column that is not a primary key
            ' column.
            If Not OrAlter Then Return MyBase.Transpile(context)
            ' The table name is taken as written in Source, so its quoting survives.
            Dim name = Source.Substring(Main.Location.Start, Main.Location.Length)
            ' ANSI uses ADD COLUMN IF NOT EXISTS. Other dialects test COL_LENGTH, which is NULL
            ' when the column is missing, and double the single quotes inside the N'...' literals.
            Dim adds = ColumnDefinitions.Where(Function(c) Not c.PrimaryKey).Select(Function(c) If(SqlTextAdapter.DialectOf(context) = SqlDialect.Ansi,
                $"ALTER TABLE {name} ADD COLUMN IF NOT EXISTS {ColumnTexts(c)}",
                $"IF COL_LENGTH(N'{Main.FullName.Replace("'", "''")}', N'{c.ColumnName.Replace("'", "''")}') IS NULL ALTER TABLE {name} ADD {ColumnTexts(c)}"))
            Return MyBase.Transpile(context).Concat(adds.Select(Function(a) SqlTextAdapter.Adapt(AutoIncrement(a, context), context))).ToList
        End Function

        Private Shared Function AutoIncrement(text As String, context As Object) As String
            ' The word boundaries leave names such as autoincrement_id untouched.
            Return Regex.Replace(text, "\bautoincrement\b", If(SqlTextAdapter.DialectOf(context) = SqlDialect.Ansi, "integer GENERATED BY DEFAULT AS IDENTITY", "int IDENTITY(1,1)"), RegexOptions.IgnoreCase)
        End Function

        Protected Overrides Function TranspileText(text As String, context As Object) As String
            ' The business key columns become a single UNIQUE constraint named BK_ plus the table
            ' name, inserted at DefinitionsEnd, which is measured from the start of this
            ' statement.
            Dim bk = ColumnDefinitions.Where(Function(c) c.IsBusinessKey).ToList
            If bk.Count > 0 Then
                ' Each column named as its definition names it: an unquoted name stays so, as PostgreSQL folds it.
                Dim names = bk.Select(Function(c) SqlToken.Tokenize(ColumnTexts(c))(0).Text)
                ' After the last definition, not after a comment ending its line; the BUSINESS KEY words all stand before it.
                text = text.Insert(DefinitionsEnd - Start, $"," & vbCrLf &
                    $"    CONSTRAINT {Identifier.Bracket("BK_" & Main.Name)} UNIQUE ({String.Join(", ", names)})")
            End If
            ' Spans are removed from the highest offset down so earlier offsets stay valid. They
            ' all lie before the inserted constraint, so the insert did not shift them.
            For Each w In BusinessKeyWords.OrderByDescending(Function(x) x.Key)
                text = text.Remove(w.Key - Start, w.Value)
            Next
            ' CREATE OR ALTER TABLE becomes CREATE TABLE IF NOT EXISTS, the form kept for ANSI.
            text = AutoIncrement(Regex.Replace(text, "^CREATE\s+OR\s+ALTER\s+TABLE\s+", "CREATE TABLE IF NOT EXISTS ", RegexOptions.IgnoreCase), context)
            ' Dialects other than ANSI drop IF NOT EXISTS and instead get a guard line that
            ' creates the table only when OBJECT_ID of type U is NULL.
            If (IfNotExists OrElse OrAlter) AndAlso SqlTextAdapter.DialectOf(context) <> SqlDialect.Ansi Then
                text = Regex.Replace(text, "^(CREATE\s+TABLE\s+)IF\s+NOT\s+EXISTS\s+", "$1", RegexOptions.IgnoreCase)
                text = $"IF OBJECT_ID(N'{Main.FullName.Replace("'", "''")}', N'U') IS NULL" & vbCrLf & text
            End If
            Return text
        End Function
    End Class
End Namespace
