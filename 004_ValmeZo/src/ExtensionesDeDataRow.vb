' Turns a DataRow's pending change into one SQL statement, and helps read, compare and describe
' row values. DataAdapterSentence picks a private builder for INSERT, UPDATE or DELETE from the
' RowState. Each builder takes names through EncorchetaSiToca and values through
' SydadexConvert.ToSQL with the given dialect. The UPDATE and DELETE builders share
' PrimeryKeyFilter for their WHERE clause. Schema lookups prefer a table stored in the TableSchema
' extended property, and otherwise read one from a DataTableReader.
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Public Module ExtensionesDeDataRow

    <Extension>
    Friend Function ColumnNamesBracketed(ByVal row As DataRow) As IEnumerable(Of String)
        ' ToList builds the names once per call, so enumerating the result again does not bracket
        ' them again.
        Return ColumnNames(row).
            Select(Function(name) Sydadex.Sql.ExtensionesDeString.EncorchetaSiToca(name)).
            ToList()
    End Function

    <Extension>
    Friend Function ColumnNames(ByVal row As DataRow) As IEnumerable(Of String)
        Return ExtensionesDeDataTable.ColumnNames(row.Table)
    End Function

    <Extension>
    Friend Function PrimaryKeyColumns(ByVal row As DataRow) As IEnumerable(Of DataColumn)
        Return row.Table.PrimaryKeyColumns()
    End Function

    <Extension>
    Friend Function AllColumns(ByVal row As DataRow) As IEnumerable(Of DataColumn)
        Return row.Table.AllColumns()
    End Function

    <Extension>
    Friend Function NonPrimaryKeyColumns(ByVal row As DataRow) As IEnumerable(Of DataColumn)
        Return row.Table.NonPrimaryKeyColumns()
    End Function

    <Extension>
    Private Function TableName(ByVal row As DataRow) As String
        Return row.Table.TableName.EncorchetaSiToca()
    End Function

    <Extension>
    Private Function PrimeryKeyFilter(ByVal row As DataRow, ByVal dialect As SqlDialect) As String
        ' Key columns are joined with AND. Rows that have an Original version take their key
        ' values from it.
        Dim keyVersion = If(row.HasVersion(DataRowVersion.Original), DataRowVersion.Original, DataRowVersion.Current)
        ' Example: key columns Id and Lin holding 5 and 2 give Id=<SQL form of 5> AND Lin=<SQL
        ' form of 2>, with each name passed through EncorchetaSiToca.
        Return String.Join(" AND ", row.PrimaryKeyColumns().Select(Function(dc) $"{dc.ColumnName.EncorchetaSiToca}={SydadexConvert.ToSQL(row(dc, keyVersion), dialect)}"))
    End Function

    <Extension>
    Public Function DataAdapterSentence(ByVal row As DataRow, ByVal dialect As SqlDialect) As String
        ' Unchanged rows give Nothing, so callers can skip them. Any other state not listed, such
        ' as Detached, throws NotImplementedException.
        Select Case row.RowState
            Case DataRowState.Unchanged
                Return Nothing
            Case DataRowState.Added
                Return row.DataAdapterAddSentence(dialect)
            Case DataRowState.Modified
                Return row.DataAdapterUpdateSentence(dialect)
            Case DataRowState.Deleted
                Return row.DataAdapterDeleteSentence(dialect)
            Case Else
                Throw New NotImplementedException()
        End Select
    End Function

    <Extension>
    Private Function DataAdapterAddSentence(ByVal row As DataRow, ByVal dialect As SqlDialect) As String
        ' Values follow AllColumns order while names come from ColumnNamesBracketed, so both must
        ' list the columns in the same order for each value to land in its own column.
        Dim sourceVals = row.Table.AllColumns.Select(Function(dc) row.ToSQL(dc, dialect)).ToList()
        Return $"INSERT INTO {row.TableName()}({row.ColumnNamesBracketed().JoinComma()}) values ({sourceVals.JoinComma()})"
    End Function

    <Extension>
    Private Function DataAdapterUpdateSentence(ByVal row As DataRow, ByVal dialect As SqlDialect) As String
        ' Key columns are left out of SET and appear only in the WHERE filter.
        Dim setSentence = row.NonPrimaryKeyColumns().Select(Function(dc) $"{dc.ColumnName.EncorchetaSiToca()}={row.ToSQL(dc, dialect)}").JoinComma()
        Return $"UPDATE {row.TableName()} SET {setSentence} WHERE {row.PrimeryKeyFilter(dialect)}"
    End Function

    <Extension>
    Private Function DataAdapterDeleteSentence(ByVal row As DataRow, ByVal dialect As SqlDialect) As String
        Return $"DELETE FROM {row.TableName()} WHERE {row.PrimeryKeyFilter(dialect)}"
    End Function

    <Extension>
    Friend Function ToSQL(ByVal row As DataRow, ByVal dc As DataColumn, ByVal dialect As SqlDialect) As String
        ' Reading the Current version of a Deleted row throws in ADO.NET, so deleted rows read
        ' their Original values and all other states read Current.
        Dim rowVersion = If(row.RowState = DataRowState.Deleted, DataRowVersion.Original, DataRowVersion.Current)
        Return SydadexConvert.ToSQL(row(dc, rowVersion), dialect)
    End Function

    <Extension>
    Public Function ToInvariant(ByVal row As DataRow, ByVal dc As DataColumn, Optional ByVal culture As CultureInfo = Nothing) As String
        ' A null cell gives an empty string instead of a formatted value. The culture is passed on
        ' as given, Nothing included.
        If row.IsNull(dc) Then Return String.Empty
        Return NeutralForm.FormatNeutral(row(dc), culture)
    End Function

    <Extension>
    Public Sub TruncateMiliseconds(ByVal row As DataRow, ByVal column As DataColumn)
        ' Null cells are left untouched, and the cell is written back only when the milliseconds
        ' are non-zero, so values without them cause no write to the row.
        If row.IsNull(column) Then Return
        Dim fechahora = CDate(row(column))
        If fechahora.Millisecond > 0 Then row(column) = ExtensionesDeDate.TruncateMiliseconds(fechahora)
    End Sub

    <Extension>
    Public Function SqlType(ByVal column As DataColumn) As String
        Dim row = GetSchemaRow(column)
        ' A column with no schema row gives an empty string.
        If row Is Nothing Then Return String.Empty
        Return Tecnologia.SqlType(row)
    End Function

    <Extension>
    Public Function GetSchemaRow(ByVal column As DataColumn) As DataRow
        Dim table = GetSchemaDataTable(column.Table)
        If table Is Nothing Then Return Nothing
        ' The column name goes through SydadexSerialize before it is placed in the Select filter.
        ' The first matching schema row is returned, or Nothing when none matches.
        Return table.Select($"ColumnName={column.ColumnName.SydadexSerialize()}").FirstOrDefault
    End Function

    <Extension>
    Public Function GetSchemaDataTable(ByVal table As DataTable) As DataTable
        If table Is Nothing Then Return Nothing

        ' A DataTable under the TableSchema key takes precedence. Any other object stored there is
        ' ignored, and the schema is read from the data instead.
        If table.ExtendedProperties.Contains("TableSchema") Then
            Dim st = TryCast(table.ExtendedProperties("TableSchema"), DataTable)
            If st IsNot Nothing Then Return st
        End If

        ' GetSchemaTable returns one row per column with a ColumnName field, which GetSchemaRow
        ' then filters on. The reader is disposed on return.
        Using reader As New DataTableReader(table)
            Return reader.GetSchemaTable()
        End Using
    End Function

    <Extension>
    Public Function [GetItem](Of T)(ByVal dr As DataRow, ByVal column As DataColumn) As T
        Return dr.GetItem(Of T)(column.ColumnName)
    End Function

    <Extension>
    Public Function [GetItem](Of T)(ByVal dr As DataRow, ByVal columnName As String) As T
        ' A missing column or a null cell returns Nothing, which becomes the default for a value
        ' type T, for example 0 for Integer.
        If Not dr.Table.ContainsColumn(columnName) Then Return Nothing
        If dr.IsNull(columnName) Then Return Nothing

        ' Enum types are built with CreateFrom from the stored value. All other types use a plain
        ' CType of the boxed cell.
        If GetType(T).IsEnum Then
            Return CType(GetType(T).CreateFrom(dr(columnName), Nothing), T)
        End If
        Return CType(dr(columnName), T)
    End Function

    <Extension>
    Public Function DataRowView(ByVal dr As DataRow) As DataRowView
        ' Scans DefaultView one row at a time, so a row that the view filters out gives Nothing.
        Return dr.Table.DefaultView.Cast(Of DataRowView).FirstOrDefault(Function(drv) drv.Row Is dr)
    End Function

    <Extension>
    Public Function DataRowViews(ByVal rows As IEnumerable(Of DataRow)) As IEnumerable(Of DataRowView)
        ' Rows without a view are dropped, so the result can be shorter than the input.
        Return rows.Select(Function(row) row.DataRowView).SkipNulls()
    End Function

    <Extension>
    Public Function MatchColumn(ByVal row As DataRow, ByVal columnName As String, ByVal value As Object) As Boolean
        ' Object.Equals on the boxed cell requires matching types: an Integer cell holding 3 does
        ' not equal a Long value of 3.
        Return row.ContainsColumn(columnName) AndAlso row(columnName).Equals(value)
    End Function

    <Extension>
    Public Function MatchColumns(ByVal row1 As DataRow, ByVal columnNames As IEnumerable(Of String), ByVal values As IEnumerable(Of Object)) As Boolean
        Dim count = columnNames.EmptyIfNull().Count

        ' Name and value lists of different lengths never match. A list that is Nothing counts as
        ' empty.
        If columnNames.EmptyIfNull().Count <> values.EmptyIfNull().Count Then Return False
        ' Each index pairs the name and the value at the same position, and every pair must match.
        Dim allMatch = count.Range(0).ToList().TrueForAll(
            Function(index)
                Return row1.MatchColumn(columnNames.ElementAt(index), values.ElementAt(index))
            End Function)

        Return allMatch
    End Function

    <Extension>
    Public Function ItemOrNothing(ByVal row As DataRow, ByVal columnIndex As Integer) As Object
        ' A missing row and a null cell both give Nothing, so callers need no separate check on
        ' the row.
        If row Is Nothing OrElse row.IsNull(columnIndex) Then Return Nothing
        Return row.ItemArray(columnIndex)
    End Function

    <Extension>
    Public Function ToSqlFormat(ByVal row As DataRow, ByVal columnName As String) As String
        ' A missing column and a null cell both produce the literal text NULL.
        If Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then Return "NULL"
        Return ExtensionesGenerales.ObjectToSqlFormat(row(columnName))
    End Function

    <Extension>
    Public Function NameAndSqlType(ByVal column As DataColumn) As String
        Dim row = GetSchemaRow(column)
        ' A column with no schema row gives an empty string instead of a name and type.
        If row Is Nothing Then Return String.Empty
        Return CreateTableBuilder.NameAndSqlType(row, Nothing)
    End Function

End Module
