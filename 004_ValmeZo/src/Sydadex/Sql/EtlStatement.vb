Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' LOAD [INSERT | UPDATE | UPSERT | MERGE | DELETE | REPLACE [ALL] | HISTORY | MASTER] [INTO]
    ''' target [KEY (columns)] [IDENTITY column [CLUSTERED]] [BUSINESS KEY] [CREATE TABLE] source.
    ''' It stands for the T-SQL that writes the source rows into the target that way, with the
    ''' audit columns of the project's EtlOptions.
    ''' </summary>
    Public Class EtlStatement
        Inherits ScriptNode
        Implements IEtlStatement

        ''' <summary>
        ''' Kind is the written load word, for example "REPLACE ALL". ApplyKind turns it into
        ''' EtlType and Type, and Nothing counts as INSERT.
        ''' </summary>
        Public Property Kind As String
        ''' <summary>
        ''' Holds the KEY (...) names; every match against source columns ignores case.
        ''' </summary>
        Public ReadOnly Property Keys As New List(Of String)
        Public Property IdentityColumnName As String
        Public Property IdentityClustered As Boolean
        Public Property WithBusinessKey As Boolean
        Public Property WithCreateTable As Boolean
        ''' <summary>
        ''' Marks a VALUES source. Transpile inserts it as written and skips every key-based form.
        ''' </summary>
        Public Property IsValues As Boolean
        Public Property SourceQuery As SelectStm
        ''' <summary>Set by an IF NOT EXISTS rule of the strategies file.</summary>
        Public Property StrategyCreateTable As Boolean

        ''' <summary>
        ''' Only ApplyKind sets this; until ApplyKind runs it keeps the enum's default value.
        ''' </summary>
        Private _EtlType As EtlType

        ''' <summary>Sets Type and EtlType from Kind (INSERT when no kind is written).</summary>
        Friend Sub ApplyKind()
            ' REPLACE ALL is mapped here directly; any other word is looked up in
            ' ScriptParser.LoadKinds.
            Dim k = If(Kind, "INSERT")
            If k = "REPLACE ALL" Then
                _EtlType = EtlType.EraseAllInsert
            Else
                _EtlType = ScriptParser.LoadKinds(k)
            End If
            ' History and HistoricoMaestro, like Merge, fall to Case Else and get
            ' InstructionType.Merge.
            Select Case _EtlType
                Case EtlType.Insert : Type = If(IsValues, InstructionType.LOAD_INSERT_VALUES, InstructionType.Insert)
                Case EtlType.Update : Type = InstructionType.Update
                Case EtlType.Upsert : Type = InstructionType.LOAD_UPSERT
                Case EtlType.Remove : Type = InstructionType.Delete
                Case EtlType.EraseInsert : Type = InstructionType.LOAD_REPLACE
                Case EtlType.EraseAllInsert : Type = InstructionType.LOAD_REPLACE_ALL
                Case Else : Type = InstructionType.Merge
            End Select
            ' A load that can't be written as T-SQL (kinds that list the columns with a source that
            ' names none, CREATE TABLE from VALUES) is a syntax error of its file, found as it is read.
            If Not IsValues AndAlso {EtlType.Update, EtlType.Upsert, EtlType.Merge, EtlType.History, EtlType.HistoricoMaestro}.Contains(_EtlType) Then NeedColumns()
            If IsValues AndAlso WithCreateTable Then Throw New Global.Crono.Sql.SyntaxErrorException($"{ValmeZo.Language.Literals.ThereIsASyntaxError} LOAD ... CREATE TABLE VALUES", Location)
        End Sub

        Public ReadOnly Property TargetTable As IIdentifier Implements IEtlStatement.TargetTable
            Get
                Return Main
            End Get
        End Property
        Public ReadOnly Property EtlType As EtlType Implements IEtlStatement.EtlType
            Get
                Return _EtlType
            End Get
        End Property
        Public ReadOnly Property Source As IQueryStatement Implements IEtlStatement.Source
            Get
                Return SourceQuery
            End Get
        End Property
        ''' <summary>Columns compared to match source and target rows.</summary>
        Public ReadOnly Property KeyColumns As IList(Of String)
            Get
                Return Keys
            End Get
        End Property
        Public ReadOnly Property IdentityColumn As String Implements IEtlStatement.IdentityColumn
            Get
                Return IdentityColumnName
            End Get
        End Property
        Public ReadOnly Property IsIdentityColumnClustered As Boolean Implements IEtlStatement.IsIdentityColumnClustered
            Get
                Return IdentityClustered
            End Get
        End Property
        ''' <summary>
        ''' Built anew on each read as an int IDENTITY(1,1) primary key that is not null and is
        ''' clustered as the IDENTITY ... CLUSTERED clause says. Without an IDENTITY clause it is
        ''' Nothing.
        ''' </summary>
        Public ReadOnly Property IdentitySchemaColumn As IColumn Implements IEtlStatement.IdentitySchemaColumn
            Get
                If IdentityColumnName Is Nothing Then Return Nothing
                Return New ColumnDefinition With {.ColumnName = IdentityColumnName, .DataType = "int IDENTITY(1,1)", .PrimaryKey = True, .NotNull = True, .Clustered = IdentityClustered}
            End Get
        End Property
        Public ReadOnly Property AddBusinessKey As Boolean Implements IEtlStatement.AddBusinessKey
            Get
                Return WithBusinessKey
            End Get
        End Property
        ''' <summary>
        ''' Always Nothing: AddCreateTable flags a created target and CreateTargetSql writes it.
        ''' </summary>
        Public ReadOnly Property CreateTable As ICreateTable Implements IEtlStatement.CreateTable
            Get
                Return Nothing
            End Get
        End Property
        ''' <summary>
        ''' True when the statement says CREATE TABLE or a strategy rule set it. Either way
        ''' Transpile emits the guarded create statement first.
        ''' </summary>
        Public ReadOnly Property AddCreateTable As Boolean Implements IEtlStatement.AddCreateTable
            Get
                Return WithCreateTable OrElse StrategyCreateTable
            End Get
        End Property

        ''' <summary>The source's columns; the KEY columns are the business key.</summary>
        Public ReadOnly Property Columns As IEnumerable(Of IColumn) Implements IEtlStatement.Columns
            Get
                ' A source without known output columns gives an empty list. A column is a
                ' business key when Keys holds it, ignoring case; for example, KEY (id) marks
                ' column ID.
                Return If(SourceQuery?.OutputColumns, New List(Of String)).
                    Select(Function(c) New ColumnDefinition With {.ColumnName = c, .IsBusinessKey = Keys.Contains(c, StringComparer.OrdinalIgnoreCase)}).
                    ToList
            End Get
        End Property

#Region "Transpile"
        ''' <summary>
        ''' Turns an empty option into Nothing, so an empty column name in the options means that
        ''' audit column is not written.
        ''' </summary>
        Private Shared Function NE(s As String) As String
            Return If(String.IsNullOrEmpty(s), Nothing, s)
        End Function

        ''' <summary>
        ''' Passes a name through Identifier.Bracket before it goes into the generated T-SQL.
        ''' </summary>
        Private Shared Function B(name As String) As String
            Return Identifier.Bracket(name)
        End Function

        ''' <summary>
        ''' Accepts the options themselves or any object with a public EtlOptions property, read by
        ''' reflection. Anything else, or a property of another type, gives Nothing, and Transpile
        ''' then uses its built-in defaults.
        ''' </summary>
        Friend Shared Function OptionsOf(context As Object) As IEtlOptions
            If context Is Nothing Then Return Nothing
            If TypeOf context Is IEtlOptions Then Return DirectCast(context, IEtlOptions)
            Dim p = context.GetType.GetProperty("EtlOptions")
            Return TryCast(p?.GetValue(context), IEtlOptions)
        End Function

        ''' <summary>
        ''' Every kind that matches rows needs keys. A missing KEY raises a syntax error at the
        ''' statement's Location when Transpile builds that SQL.
        ''' </summary>
        Private Function NeedKeys() As List(Of String)
            If Keys.Count = 0 Then Throw New Global.Crono.Sql.SyntaxErrorException($"{ValmeZo.Language.Literals.ThereIsASyntaxError} LOAD {Kind} {Main.FullName}: KEY (...)?", Location)
            Return Keys
        End Function

        ''' <summary>
        ''' Unknown output columns (for example SELECT *) or an empty list raise the syntax error.
        ''' Plain inserts avoid it because InsertSql handles unknown columns itself.
        ''' </summary>
        Private Function NeedColumns() As List(Of String)
            Dim cols = SourceQuery?.OutputColumns
            If cols Is Nothing OrElse cols.Count = 0 Then Throw New Global.Crono.Sql.SyntaxErrorException($"{ValmeZo.Language.Literals.ThereIsASyntaxError} LOAD {Kind} {Main.FullName}: SELECT *?", Location)
            Return cols
        End Function

        Public Overrides Function Transpile(context As Object) As IEnumerable(Of String)
            Dim options = OptionsOf(context)
            ' The current-date SQL comes from the options' CurrentDateExpression, else GETDATE().
            ' It stamps every audit and history date below.
            Dim now = If(options?.CurrentDateExpression?.SydadexSql, "GETDATE()")
            Dim t = Main.FullName
            ' A VALUES source is its text as written. A query is transpiled with the same context
            ' and its lines joined. A trailing semicolon is dropped so the text can sit inside (
            ' ... ) AS s.
            Dim src = If(IsValues, SourceQuery.SydadexSql, String.Join(vbCrLf, SourceQuery.Transpile(context))).TrimEnd(";"c)
            Dim result As New List(Of String)
            ' Each audit column applies only to some kinds. The inserted date goes with kinds that
            ' add rows, the updated date with Update, Upsert and Merge, and the deleted date with
            ' Remove and Merge. So Upsert with all three options writes the inserted and updated
            ' dates but not the deleted one.
            Dim insertCol = If({EtlType.Insert, EtlType.Upsert, EtlType.Merge, EtlType.EraseInsert, EtlType.EraseAllInsert}.Contains(EtlType), NE(options?.InsertedDateColumnName), Nothing)
            Dim updateCol = If({EtlType.Update, EtlType.Upsert, EtlType.Merge}.Contains(EtlType), NE(options?.UpdatedDateColumnName), Nothing)
            Dim deleteCol = If({EtlType.Remove, EtlType.Merge}.Contains(EtlType), NE(options?.DeletedDateColumnName), Nothing)
            Dim startCol = If(NE(options?.StartDateColumnName), "StartDate")
            Dim endCol = If(NE(options?.EndDateColumnName), "EndDate")
            ' Example: with no options this is '2100-01-01'. Current history rows are those whose
            ' end column holds this literal.
            Dim endDate = $"'{If(options Is Nothing, New Date(2100, 1, 1), options.DefaultEndDate):yyyy-MM-dd}'"

            ' The create statement comes first, so loadFirst marks where the load's own statements
            ' start.
            If AddCreateTable Then result.Add(CreateTargetSql(options, insertCol, updateCol, deleteCol, startCol, endCol))
            ' A source WITH c AS (...) SELECT ...: T-SQL takes no WITH in a derived table, so the common
            ' table expressions go before each statement of the load and the SELECT stands for the source.
            Dim cte As String = Nothing, loadFirst = result.Count, depth = 0
            Dim tokens = SqlToken.Tokenize(src)
            ' depth counts parentheses so any SELECT inside a CTE body is passed over, and the
            ' first SELECT at depth 0 splits the text. Example: WITH c AS (SELECT 1 AS a) SELECT a
            ' FROM c splits into the WITH ... ) prefix and SELECT a FROM c.
            If tokens.Count > 0 AndAlso tokens(0).IsWord("WITH") Then
                For Each tk In tokens
                    If tk.IsSymbol("(") Then depth += 1
                    If tk.IsSymbol(")") Then depth -= 1
                    If depth = 0 AndAlso tk.IsWord("SELECT") Then cte = src.Substring(0, tk.Start) : src = src.Substring(tk.Start) : Exit For
                Next
            End If

            ' A VALUES load always inserts as written, whatever its kind, and returns before audit
            ' columns, key checks and CTE prefixing.
            If IsValues Then
                result.Add($"INSERT INTO {t} {src}")
                Return result
            End If

            Select Case EtlType
                Case EtlType.Insert
                    result.Add(InsertSql(t, src, insertCol, now, Nothing))
                Case EtlType.EraseAllInsert
                    ' REPLACE ALL empties the target and then inserts every source row, as two
                    ' separate statements.
                    result.Add($"DELETE FROM {t}")
                    result.Add(InsertSql(t, src, insertCol, now, Nothing))
                Case EtlType.EraseInsert
                    ' Deletes the target rows whose key is in the source and then inserts the
                    ' whole source, so matched rows are replaced and new ones added. Example: keys
                    ' Id and Code join as t.Id = s.Id AND t.Code = s.Code, each name bracketed.
                    result.Add($"DELETE t FROM {t} AS t WHERE EXISTS (SELECT 1 FROM ({src}) AS s WHERE {KeyJoin()})")
                    result.Add(InsertSql(t, src, insertCol, now, Nothing))
                Case EtlType.Remove
                    ' With a deleted-date column this is a soft delete that stamps only rows not
                    ' yet stamped; without one, matching rows are deleted.
                    If deleteCol IsNot Nothing Then
                        result.Add($"UPDATE t SET t.{B(deleteCol)} = {now} FROM {t} AS t WHERE t.{B(deleteCol)} IS NULL AND EXISTS (SELECT 1 FROM ({src}) AS s WHERE {KeyJoin()})")
                    Else
                        result.Add($"DELETE t FROM {t} AS t WHERE EXISTS (SELECT 1 FROM ({src}) AS s WHERE {KeyJoin()})")
                    End If
                Case EtlType.Update
                    ' Key columns only join the rows; every other source column overwrites the
                    ' target's.
                    Dim sets = NonKeyColumns().Select(Function(c) $"t.{B(c)} = s.{B(c)}").ToList
                    If updateCol IsNot Nothing Then sets.Add($"t.{B(updateCol)} = {now}")
                    result.Add($"UPDATE t SET {String.Join(", ", sets)} FROM {t} AS t INNER JOIN ({src}) AS s ON {KeyJoin()}")
                Case EtlType.Upsert, EtlType.Merge
                    result.Add(MergeSql(t, src, now, insertCol, updateCol, deleteCol, EtlType = EtlType.Merge))
                Case EtlType.History, EtlType.HistoricoMaestro
                    Dim cols = NeedColumns()
                    Dim nonKeys = NonKeyColumns()
                    If nonKeys.Count > 0 Then
                        ' Closes the current version of a row whose non-key values changed. EXCEPT
                        ' treats NULLs as equal, so NULL staying NULL counts as no change.
                        result.Add($"UPDATE t SET t.{B(endCol)} = {now} FROM {t} AS t INNER JOIN ({src}) AS s ON {KeyJoin()} " &
                                   $"WHERE t.{B(endCol)} = {endDate} AND EXISTS (SELECT {String.Join(", ", nonKeys.Select(Function(c) "s." & B(c)))} EXCEPT SELECT {String.Join(", ", nonKeys.Select(Function(c) "t." & B(c)))})")
                    End If
                    ' Then adds a current version for every source key with no current row, which
                    ' covers new keys and the rows just closed above. This is why the close must
                    ' run before the insert.
                    result.Add($"INSERT INTO {t} ({String.Join(", ", cols.Select(Function(c) B(c)))}, {B(startCol)}, {B(endCol)}) " &
                               $"SELECT {String.Join(", ", cols.Select(Function(c) "s." & B(c)))}, {now}, {endDate} FROM ({src}) AS s " &
                               $"WHERE NOT EXISTS (SELECT 1 FROM {t} AS t WHERE {KeyJoin()} AND t.{B(endCol)} = {endDate})")
            End Select
            ' The WITH prefix goes before each load statement but not before the create statement,
            ' since each T-SQL statement needs its own copy of the CTEs.
            If cte IsNot Nothing Then result = result.Select(Function(x, i) If(i < loadFirst, x, cte & x)).ToList
            Return result
        End Function

        Private Function NonKeyColumns() As List(Of String)
            ' Example: KEY (Id) with source columns ID and Name gives Name, because the key match
            ' ignores case.
            Dim keys = NeedKeys()
            Return NeedColumns().Where(Function(c) Not keys.Contains(c, StringComparer.OrdinalIgnoreCase)).ToList
        End Function

        Private Function KeyJoin() As String
            Return String.Join(" AND ", NeedKeys().Select(Function(k) $"t.{B(k)} = s.{B(k)}"))
        End Function

        ''' <summary>
        ''' Example: columns A and B with inserted column Ins give INSERT INTO t (A, B, Ins) SELECT
        ''' s.A, s.B, now FROM (src) AS s, each name bracketed. Every caller in this class passes
        ''' Nothing for where.
        ''' </summary>
        Private Function InsertSql(t As String, src As String, insertCol As String, now As String, where As String) As String
            Dim cols = SourceQuery.OutputColumns
            If cols Is Nothing OrElse cols.Count = 0 Then
                ' Unknown columns (SELECT *): the target has the source's columns, then the audit
                ' one, as CREATE TABLE of the load makes it.
                If insertCol Is Nothing Then Return $"INSERT INTO {t} {src}"
                Return $"INSERT INTO {t} SELECT s.*, {now} FROM ({src}) AS s{If(where Is Nothing, "", " WHERE " & where)}"
            End If
            Dim target = cols.Select(Function(c) B(c)).ToList
            Dim values = cols.Select(Function(c) "s." & B(c)).ToList
            If insertCol IsNot Nothing Then target.Add(B(insertCol)) : values.Add(now)
            Return $"INSERT INTO {t} ({String.Join(", ", target)}) SELECT {String.Join(", ", values)} FROM ({src}) AS s{If(where Is Nothing, "", " WHERE " & where)}"
        End Function

        Private Function MergeSql(t As String, src As String, now As String, insertCol As String, updateCol As String, deleteCol As String, withDelete As Boolean) As String
            ' Upsert and Merge both need KEY and known columns. The WHEN MATCHED branch is left
            ' out when every column is a key, because there is nothing to update.
            Dim cols = NeedColumns()
            Dim nonKeys = NonKeyColumns()
            Dim sb As New System.Text.StringBuilder
            sb.AppendLine($"MERGE {t} AS t")
            sb.AppendLine($"USING ({src}) AS s")
            sb.AppendLine($"ON {KeyJoin()}")
            If nonKeys.Count > 0 Then
                Dim sets = nonKeys.Select(Function(c) $"t.{B(c)} = s.{B(c)}").ToList
                If updateCol IsNot Nothing Then sets.Add($"t.{B(updateCol)} = {now}")
                ' A Merge clears the deleted date of a soft-deleted row that comes back in the
                ' source.
                If withDelete AndAlso deleteCol IsNot Nothing Then sets.Add($"t.{B(deleteCol)} = NULL")
                ' The EXISTS ... EXCEPT test updates only rows whose non-key values differ, so
                ' unchanged rows keep their updated date.
                sb.AppendLine($"WHEN MATCHED AND EXISTS (SELECT {String.Join(", ", nonKeys.Select(Function(c) "s." & B(c)))} EXCEPT SELECT {String.Join(", ", nonKeys.Select(Function(c) "t." & B(c)))}) THEN UPDATE SET {String.Join(", ", sets)}")
            End If
            Dim target = cols.Select(Function(c) B(c)).ToList
            Dim values = cols.Select(Function(c) "s." & B(c)).ToList
            If insertCol IsNot Nothing Then target.Add(B(insertCol)) : values.Add(now)
            sb.Append($"WHEN NOT MATCHED BY TARGET THEN INSERT ({String.Join(", ", target)}) VALUES ({String.Join(", ", values)})")
            ' Only Merge handles target rows absent from the source. They are stamped as deleted
            ' once, or deleted outright when there is no deleted column.
            If withDelete Then
                sb.AppendLine()
                If deleteCol IsNot Nothing Then
                    sb.Append($"WHEN NOT MATCHED BY SOURCE AND t.{B(deleteCol)} IS NULL THEN UPDATE SET t.{B(deleteCol)} = {now}")
                Else
                    sb.Append("WHEN NOT MATCHED BY SOURCE THEN DELETE")
                End If
            End If
            ' T-SQL requires a MERGE statement to end with a semicolon.
            sb.Append(";")
            Return sb.ToString
        End Function

        ''' <summary>
        ''' The target made from the source's shape (SELECT TOP (0) ... INTO), with the identity and
        ''' audit columns, when it does not exist yet.
        ''' </summary>
        Private Function CreateTargetSql(options As IEtlOptions, insertCol As String, updateCol As String, deleteCol As String, startCol As String, endCol As String) As String
            Dim extra As New List(Of String)
            ' SELECT ... INTO with IDENTITY(int, 1, 1) makes the new table's identity column,
            ' placed before the source columns.
            If IdentityColumnName IsNot Nothing Then extra.Add($"IDENTITY(int, 1, 1) AS {B(IdentityColumnName)}")
            extra.Add("s.*")
            For Each c In {insertCol, updateCol, deleteCol}.Where(Function(x) x IsNot Nothing)
                ' CAST(NULL AS datetime) gives SELECT INTO a datetime column, and TOP (0) copies
                ' no rows.
                extra.Add($"CAST(NULL AS datetime) AS {B(c)}")
            Next
            If {EtlType.History, EtlType.HistoricoMaestro}.Contains(EtlType) Then
                extra.Add($"CAST(NULL AS datetime) AS {B(startCol)}")
                extra.Add($"CAST(NULL AS datetime) AS {B(endCol)}")
            End If
            ' The source here is the untranspiled SydadexSql text, unlike the text the load
            ' statements use.
            Dim src = If(IsValues, Nothing, SourceQuery.SydadexSql.TrimEnd(";"c))
            If src Is Nothing Then Throw New Global.Crono.Sql.SyntaxErrorException($"{ValmeZo.Language.Literals.ThereIsASyntaxError} LOAD ... CREATE TABLE VALUES", Location)
            ' Single quotes in the name are doubled for the N'...' literal. OBJECT_ID with N'U'
            ' looks for a user table, so the create runs only when the target is absent.
            Return $"IF OBJECT_ID(N'{Main.FullName.Replace("'", "''")}', N'U') IS NULL SELECT TOP (0) {String.Join(", ", extra)} INTO {Main.FullName} FROM ({src}) AS s"
        End Function
#End Region
    End Class
End Namespace
