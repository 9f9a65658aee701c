' Extension helpers over the SQL model's tables, columns and ETL statements. Join-graph walks
' (from the catalog's JoinsFrom) find paths and reachable joins between tables, and lookups
' resolve columns and foreign keys by equivalent names. Text builders produce DELETE, UPDATE,
' INSERT and DDL strings. The primary-key variants first query the catalog for the single matching
' row and turn it into the WHERE predicate. Schema helpers compare a definition with what a data
' source reports, and the last helpers cover security tables and DataTable conversion.
Imports System.Runtime.CompilerServices
Imports System.Text
Imports Sydadex.Sql

Public Module ExtensionesDeTable

#Region "Relaciones"

    <Extension()>
    Function DefaultColumnsUsingForJoinWith(tabla1 As ITable, tabla2 As ITable) As IEnumerable(Of String)
        ' Join columns default to tabla2's primary key columns that tabla1 also has, skipping
        ' absent ones. Without a primary key, tabla2's columns are taken in order only while
        ' tabla1 has them, so tabla2 = (A, B, C) against tabla1 = (A, C) yields just A.
        Dim returnList As New List(Of String)
        If tabla2.PkColumns.IsNullOrEmpty Then
            For Each c In tabla2.ColumnNames
                If Not tabla1.ColumnNames.Contains(c) Then Exit For
                returnList.Add(c)
            Next
        Else
            For Each pk In tabla2.PkColumns
                If tabla1.ColumnNames.Contains(pk) Then returnList.Add(pk)
            Next
        End If
        Return returnList
    End Function

    <Extension()>
    Function JoinsWithPathTo(table As ITable, tableToFind As ITable) As IEnumerable(Of IJoin)
        ' The starting table seeds the visited set, so a path never returns to it.
        Return table.JoinsWithPathTo(tableToFind, New HashSet(Of ITable) From {table})
    End Function
    <Extension()>
    Private Function JoinsWithPathTo(table As ITable, tableToFind As ITable, path As HashSet(Of ITable)) As IEnumerable(Of IJoin)
        ' Keeps a join if it reaches the target directly or leads on to it without revisiting a
        ' table in the path. Each branch gets its own copy of the path plus the next table, so a
        ' table seen on one branch stays reachable on another. Where is lazy, and FirstOrDefault
        ' stops each inner search at its first hit.
        Return table.Catalog.JoinsFrom(table).
               Where(Function(join) join.Table2 Is tableToFind OrElse _
                                    (Not path.Contains(join.Table2) AndAlso
                                     join.Table2.JoinsWithPathTo(tableToFind, New HashSet(Of ITable)(path) From {join.Table2}).FirstOrDefault IsNot Nothing))
    End Function

    <Extension()>
    Function ExistsPathTo(table As ITable, tableToFind As ITable) As Boolean
        ' A table counts as reaching itself even when it has no joins.
        Return table Is tableToFind OrElse table.JoinsWithPathTo(tableToFind).FirstOrDefault IsNot Nothing
    End Function

    <Extension()>
    Function JoinsTree(table As ITable) As IEnumerable(Of IJoin)
        ' One list is shared through the whole recursion and returned as the result.
        Return table.JoinsTree(New List(Of IJoin))
    End Function
    <Extension()>
    Private Function JoinsTree(table As ITable, returnList As List(Of IJoin)) As List(Of IJoin)
        ' Depth-first pre-order walk. Skipping joins already in the list stops cycles from
        ' recursing forever, and each join appears once.
        For Each jn In table.Catalog.JoinsFrom(table)
            If Not returnList.Contains(jn) Then
                returnList.Add(jn)
                jn.Table2.JoinsTree(returnList)
            End If
        Next
        Return returnList
    End Function

    <Extension()>
    Function EsCampoEquivalente(campo1 As ITableColumn, campo2 As ITableColumn)
        ' Names match ignoring case, with a null name treated as empty, and the owning tables must
        ' also be equivalent.
        Return campo2.Name.EmptyIfNull.ToUpperInvariant = campo1.Name.EmptyIfNull.ToUpperInvariant AndAlso
               campo2.Table.EsTablaEquivalente(campo1.Table)
    End Function
    <Extension()>
    Function EsTablaEquivalente(tabla1 As ITable, tabla2 As ITable)
        ' Either table being Nothing gives False. Or evaluates both sides, which is harmless here.
        If tabla1 Is Nothing Or tabla2 Is Nothing Then
            Return False
        Else
            Return ExtensionesDeString.IsTableNameEquivalent(tabla1.TableName, tabla2.TableName)
        End If
    End Function
    <Extension()>
    Function EsTablaEquivalenteConMismoAlias(tabla1 As ITable, tabla2 As ITable)
        ' Both the table name and the alias must be equivalent.
        Return tabla1.EsTablaEquivalente(tabla2) AndAlso
               tabla1.TableAlias.EsEquivalente(tabla2.TableAlias)
    End Function
    <Extension()>
    Function IsUsingAlias(tabla As ITable) As Boolean
        ' Only the last dot-separated part of the name, split with quotes respected, is compared.
        ' So "dbo.Clientes" with alias "Clientes" is not using an alias, while alias "c" is.
        Return Not tabla.TableName.SplitConsiderandoComillas(".").Last.EsEquivalente(tabla.TableAlias)
    End Function

    <Extension()>
    Function FullNameWithAlias(tabla As ITable) As String
        ' Exact comparison: "dbo.X" with alias "X" gives "dbo.X (X)".
        If tabla.TableName.Equals(tabla.TableAlias) Then
            Return tabla.TableAlias
        End If
        Return $"{tabla.TableName} ({tabla.TableAlias})"
    End Function

#End Region

#Region "Columns"

    <Extension()>
    Function ContainsColumn(table As ITable, columnName As String) As Boolean
        Return table.FindColumn(columnName) IsNot Nothing
    End Function

    <Extension()>
    Function FindColumn(table As ITable, columnName As String) As ITableColumn
        ' First column whose name is equivalent. Nothing when none match, which ContainsColumn
        ' relies on.
        Return table.TableColumns.Where(Function(c) c.Name.EsEquivalente(columnName)).FirstOrDefault
    End Function

    <Extension()>
    Function FindForeignKey(detailedTable As ICommonTable, masterTable As ICommonTable) As IForeignKey
        Return detailedTable.FindForeignKey(masterTable.TableName.ToIdentifier)
    End Function
    <Extension()>
    Function FindForeignKey(detailedTable As ICommonTable, masterTableName As IIdentifier) As IForeignKey
        ' Takes the first foreign key whose referenced table name is equivalent to the master, so
        ' with several keys to the same master only one is returned.
        Return detailedTable.ForeignKeys.
               Where(Function(fk) ExtensionesDeString.IsTableNameEquivalent(fk.ReferencedTableName.ToIdentifier, masterTableName)).
               FirstOrDefault
    End Function

    <Extension()>
    Function PrimaryKeyColumns(table As ITable) As IEnumerable(Of ITableColumn)
        ' A null table or null key list gives an empty list, which the count check then returns.
        Dim result = (table?.PkColumns).EmptyIfNull.Select(Function(pk) table.FindColumn(pk)).SkipNulls.ToList
        ' When any key name fails to resolve to a column, the counts differ and the function ends
        ' without a Return, yielding Nothing.
        If result.Count = (table?.PkColumns).EmptyIfNull.Count Then Return result
    End Function

#End Region

#Region "Sentencias Delete y Update. Ordenadas"

    <Extension()>
    Function DeleteSentence(table As ITable, predicate As String) As String
        Dim sb As New StringBuilder
        sb.AppendLine($"DELETE FROM {table.TableName}")
        ' With an empty predicate no WHERE is written, and the statement covers every row.
        If Not predicate.IsNullOrEmpty Then
            sb.AppendLine($"WHERE {predicate}")
        End If
        Return sb.ToString
    End Function

    <Extension()>
    Function UpdateSentence(table As ITable, dic As StringDictionary(Of Object), predicate As String) As String
        Dim sb As New StringBuilder
        sb.AppendLine($"UPDATE {table.TableName}")
        sb.AppendLine("SET")
        ' Each dictionary entry becomes an assignment, one per line with commas, indented under
        ' SET.
        sb.AppendLine(dic.Select(Function(item) item.ToAssignationString).JoinCommaLines.Tabulado)
        If Not predicate.IsNullOrEmpty Then
            sb.AppendLine("WHERE")
            sb.AppendLine(predicate.TabuladoTalCual)
        End If
        Return sb.ToString
    End Function

#End Region

#Region "Sentencias Insert"

    <Extension()>
    Function InsertSentence(table As ITable, dic As StringDictionary(Of Object)) As String
        Dim sb As New StringBuilder
        ' Each value names its column, which the statement's column list takes, so the dictionary
        ' may leave out columns (an identity) and follow any order.
        Dim cols = dic.Select(Function(item) $"{item.ValueSql} {item.Key.EncorchetaSiToca}")
        ' The statement carries no column list: the aliased values fill the table's columns by
        ' their position in the SELECT.
        Return $"INSERT INTO {table.TableName} SELECT {cols.JoinComma};"
    End Function

#End Region

#Region "Queries"

    <Extension()>
    Function GetPrimaryKeyRow(table As ITable, predicate As String) As DataRow
        Dim catalog As ICommonCatalog = table.Catalog
        Dim catalogQB As New QueryBuilder(catalog)
        ' Only the key columns are selected, so the one row returned identifies the record
        ' exactly.
        For Each pk In table.PrimaryKeyColumns
            catalogQB.AddColumn(pk.Name, pk.FullName, False)
        Next
        catalogQB.AddPredicate(predicate)
        Dim rows = catalog.ExecuteQuery(catalogQB.SydadexSql).DataRows
        ' Zero rows and several rows are each rejected, so callers only ever act on exactly one
        ' record.
        If rows.Count = 0 Then Throw New NotExpectedException(Language.Literals.TheRecordToDeleteOrUpdateWasNotFound)
        If rows.Count <> 1 Then Throw New NotExpectedException(Language.Literals.OnlyASingleRecordCanBeDeletedOrUpdated)
        Return rows.Single
    End Function

    <Extension()>
    Function DeleteRowByItsPrimaryKeySentence(table As ITable, predicate As String) As String
        ' The caller's predicate is swapped for one built from the found row's key values, so the
        ' DELETE touches that single row.
        Return table.DeleteSentence(table.GetPrimaryKeyRow(predicate).ToSydadexSqlPredicate)
    End Function

    <Extension()>
    Function UpdateRowByItsPrimaryKeySentence(table As ITable, dic As StringDictionary(Of Object), predicate As String) As String
        ' Same key lookup as the delete, so the UPDATE is limited to the one matched row.
        Return table.UpdateSentence(dic, table.GetPrimaryKeyRow(predicate).ToSydadexSqlPredicate)
    End Function

#End Region

#Region "ITableColumnRef Implementation"

    <Extension()>
    Function FullName(column As ITableColumn) As String
        ' Uses the alias, not the table name, as the qualifier, each part bracketed when needed.
        Return $"{column.Table.TableAlias.EncorchetaSiToca}.{column.Name.EncorchetaSiToca}"
    End Function

#End Region

#Region "Eliminación de columnas"

    <Extension()>
    Function TryGetTableColumns(table As CommonTable, ds As IDataSource) As IEnumerable(Of String)
        Dim tableIdentifier = table.TableName.ToIdentifier
        Try
            ' Any failure, like a missing table, gives an empty list, so callers see no columns
            ' rather than an error.
            If ds.ExistsTable(tableIdentifier) Then
                Return ds.GetTableInfo(tableIdentifier).Columns.Select(Function(c) c.ColumnName)
            Else
                Return {}
            End If
        Catch ex As Exception
            Return {}
        End Try
    End Function

    <Extension()>
    Function ColumnsToDelete(table As CommonTable, ds As IDataSource) As IEnumerable(Of String)
        ' Columns the data source has but the definition lacks, matched with FindColumn's
        ' equivalence. When the source can't be read, nothing is proposed.
        Return table.TryGetTableColumns(ds).
                     Where(Function(c) Not table.ContainsColumn(c))
    End Function

    ''' <summary>
    ''' The keys of the table's definition that the data source does not have yet (Ansi sources
    ''' have no ADD IF NOT EXISTS CONSTRAINT); every key when they cannot be read.
    ''' </summary>
    <Extension()>
    Function ForeignKeysToAdd(table As CommonTable, ds As IDataSource) As IEnumerable(Of IForeignKey)
        Dim existing As IEnumerable(Of String) = {}
        Try
            Dim tableIdentifier = table.TableName.ToIdentifier
            ' ToList runs inside the Try, so read errors are caught here and existing stays empty.
            If ds.ExistsTable(tableIdentifier) Then existing = ds.GetTableInfo(tableIdentifier).ForeignKeys.Select(Function(fk) fk.ForeignKeyName).ToList
        Catch ex As Exception
        End Try
        ' Names are matched ignoring case, and a null key list gives no keys.
        Return table.ForeignKeys.EmptyIfNull.Where(Function(fk) Not existing.Contains(fk.Name, StringComparer.OrdinalIgnoreCase))
    End Function

#End Region

#Region "Queries para modificar la DB como commandText (en lugar de objetos)"

    <Extension()>
    Function AddColumnCode(table As CommonTable, column As ICommonTableColumn) As String
        ' Nullability is always written explicitly, both when adding and when altering.
        Dim nullableInstruction = If(column.IsNullable, "NULL", "NOT NULL")
        Return $"ALTER TABLE {table.TableName} ADD {column.Name.EncorchetaSiToca} {column.DataType} {nullableInstruction}"
    End Function

    <Extension()>
    Function AlterColumnCode(table As CommonTable, column As ICommonTableColumn) As String
        Dim nullableInstruction = If(column.IsNullable, "NULL", "NOT NULL")
        Return $"ALTER TABLE {table.TableName} ALTER COLUMN {column.Name.EncorchetaSiToca} {column.DataType} {nullableInstruction}"
    End Function

    <Extension()>
    Function DropForeignKeyCode(table As CommonTable, fk As ForeignKey) As String
        ' The constraint is named with its brackets, added when needed, but not schema-qualified.
        Return $"ALTER TABLE {table.TableName} DROP CONSTRAINT {fk.Name.EncorchetaSiToca}"
    End Function
#End Region

#Region "EtlTableColumns: Aquellos campos que salen de un ETL, incluyendo la posibilidad de las KBs"

    <Extension()>
    Public Iterator Function CreateOrAlterTableAsQuery(targetTable As IIdentifier, etl As IEtlStatement,
                                             engine As ISharedContext) As IEnumerable(Of String)
        Dim ds = engine.Connection
        ' The iterator yields nothing without a connection, for target names with more than two
        ' bracket-aware dotted parts, or when no columns can be built from the ETL. Otherwise it
        ' yields exactly one statement.
        If ds Is Nothing Then Exit Function
        Dim targetTableName = targetTable.FullName.ApplyReplacements(engine)
        Dim tableInfo = ds.GetTableInfo(targetTable)
        Dim selectSpl = etl.Source.Query
        Dim sqlCols = ds.TryCreateColumns(etl, engine)?.ToList
        If targetTableName.DividePorPuntosConsiderandoCorchetes.Count > 2 OrElse sqlCols Is Nothing Then Exit Function
        ' No table info means the table is absent, so CREATE; otherwise columns are altered
        ' against the existing table.
        If tableInfo Is Nothing Then
            Yield CreateTableAsQuery(targetTable, etl, sqlCols)
        Else
            Yield tableInfo.AlterTableColumnAsQuery(etl, sqlCols)
        End If
    End Function

    <Extension()>
    Public Iterator Function AuditColumns(options As IEtlOptions, etl As EtlType) As IEnumerable(Of String)
        If options Is Nothing Then Exit Function
        ' Each configured audit column is yielded only when the ETL type enables that audit.
        ' History contributes both the start and the end column.
        If options.InsertedDateColumnName IsNot Nothing AndAlso etl.AuditInserts Then Yield options.InsertedDateColumnName
        If options.UpdatedDateColumnName IsNot Nothing AndAlso etl.AuditUpdates Then Yield options.UpdatedDateColumnName
        If options.DeletedDateColumnName IsNot Nothing AndAlso etl.AuditDeletes Then Yield options.DeletedDateColumnName
        If options.StartDateColumnName IsNot Nothing AndAlso etl.AuditHistory Then Yield options.StartDateColumnName
        If options.EndDateColumnName IsNot Nothing AndAlso etl.AuditHistory Then Yield options.EndDateColumnName
    End Function

    Public Function CreateTableAsQuery(table As IIdentifier, etl As IEtlStatement, columns As IEnumerable(Of IColumn)) As String
        Dim sb As New Text.StringBuilder
        sb.AppendLine($"CREATE TABLE {table.FullName}(")
        Dim bkCols As New List(Of String)
        Dim columnsDefinitionList As New List(Of String)
        For Each col In columns
            ' Computed columns are written as expressions. Columns with neither an expression nor
            ' a data type are left out entirely.
            If col.ComputedExpression IsNot Nothing Then
                columnsDefinitionList.Add($"[{col.Name}] AS {col.ComputedExpression.SydadexSql}")
            ElseIf col.HasDataType Then
                Dim parts As New List(Of String) From {col.TypeNullableDefinition}
                If col.DefaultValue IsNot Nothing Then parts.Add($"DEFAULT {col.DefaultValue}".NoTranslate)
                ' A key column reads like "<type definition> PRIMARY KEY CLUSTERED", or
                ' NONCLUSTERED when not clustered.
                If col.IsPK Then parts.Add("PRIMARY KEY") : parts.Add(If(col.IsClustered, "CLUSTERED", "NONCLUSTERED"))
                ' In this single-line If, the CLUSTERED after the colon is added only for unique
                ' or non-unique columns.
                If col.IsUnique Or col.IsNonUnique Then parts.Add(If(col.IsUnique, "UNIQUE", "NONUNIQUE")) : If col.IsClustered Then parts.Add("CLUSTERED")
                If col.IsFK Then parts.Add(col.ForeignKey.SydadexSQL)
                If col.BkMark Then bkCols.Add(col.Name.EncorchetaSiToca)
                columnsDefinitionList.Add(parts.JoinSpace)
            End If
        Next
        ' The business key constraint is appended only when some column is marked and the ETL asks
        ' for it.
        If bkCols.Count <> 0 And etl.AddBusinessKey Then columnsDefinitionList.Add(table.BusinessKeyDefinition(bkCols))
        sb.AppendLine(columnsDefinitionList.JoinCommaLines.Tabulado)
        sb.AppendLine(")")
        Return sb.ToString
    End Function

    <Extension()> Function BusinessKeyDefinition(table As IIdentifier, businessKey As ConstraintInfo) As String
        ' Each overload ends in the string version, so constraint naming is the same everywhere.
        Return table.BusinessKeyDefinition(businessKey.Columns.Select(Function(bk) bk.ColumnName.EncorchetaSiToca))
    End Function
    <Extension()> Function BusinessKeyDefinition(table As IIdentifier, bks As IEnumerable(Of IColumn)) As String
        ' An empty or null column set gives Nothing instead of a constraint with no columns.
        If bks.IsNullOrEmpty Then Return Nothing
        Return table.BusinessKeyDefinition(bks.Select(Function(bk) bk.Name.EncorchetaSiToca))
    End Function
    <Extension()> Function BusinessKeyDefinition(table As IIdentifier, bks As IEnumerable(Of String)) As String
        ' E.g. columns [A] and [B] give CONSTRAINT [<name>] UNIQUE ([A], [B]).
        Return $"CONSTRAINT [{table.TableBusinessKeyName}] UNIQUE ({bks.JoinComma})"
    End Function

    <Extension()>
    Private Function AuditDeletes(etl As EtlType) As Boolean
        ' Deletes are audited only for the Remove and EraseInsert types.
        Return etl.IsIn(EtlType.Remove, EtlType.EraseInsert)
    End Function

    <Extension()>
    Private Function AuditHistory(etl As EtlType) As Boolean
        Return etl = EtlType.History
    End Function

#End Region


    <Extension()>
    Function IsSecurityTable(table As ITable) As Boolean
        ' A security table has no security join of its own, but at least one other table points to
        ' it through theirs.
        Return table.SecurityJoin Is Nothing AndAlso Not table.SecuredTables.IsEmpty
    End Function
    <Extension()>
    Function SecuredTables(table As ITable) As IEnumerable(Of ITable)
        ' A null table or catalog gives an empty sequence.
        Return (table?.Catalog?.Tables).EmptyIfNull.Where(Function(t) t.SecurityJoin?.Table2 Is table)
    End Function

#Region "Tabla a List"

    ''' <summary>()
    ''' Devuelve una colección de diccionarios a partir de un System.Data.DataTable.
    ''' Las claves son los nombres de las columnas de la tabla.
    ''' Cada elemento es una fila de la tabla.
    ''' </summary>
    <Extension>
    Function ToList(dt As DataTable) As List(Of Dictionary(Of String, Object))
        Dim result As New List(Of Dictionary(Of String, Object))
        For Each dr In dt.DataRows
            Dim item As New Dictionary(Of String, Object)
            For Each dc In dt.DataColumns
                ' Each row becomes a dictionary keyed by column name, with the row's values kept
                ' in column order.
                item.Add(dc.ColumnName, dr.GetItem(Of Object)(dc))
            Next
            result.Add(item)
        Next
        Return result
    End Function

    <Extension()>
    Function MarkdownTable(dt As DataTable) As String
        ' Goes through ToList so the Markdown is built from the list-of-dictionaries form.
        Return dt.ToList.MarkdownTable
    End Function

#End Region

End Module
