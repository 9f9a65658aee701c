Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Partial Public Module ExtensionesDeTable

    ''' <summary>
    ''' True when the column is part of the primary key of its table.
    ''' </summary>
    <Extension()>
    Function IsPk(column As ITableColumn) As Boolean
        Return (column.Table?.PkColumns).EmptyIfNull.Any(Function(pk) pk.EsEquivalente(column.Name))
    End Function

    ''' <summary>
    ''' The column as the trees of tables show it: Name (type).
    ''' </summary>
    <Extension()>
    Function GetNameWithDataType(column As ITableColumn) As String
        If String.IsNullOrEmpty(column.DataType) Then Return column.Name
        Return $"{column.Name} ({column.DataType})"
    End Function

    ''' <summary>
    ''' Names of the columns of the table, in their order.
    ''' </summary>
    <Extension()>
    Function ColumnNames(table As ITable) As IEnumerable(Of String)
        Return table.TableColumns.EmptyIfNull.Select(Function(c) c.Name).ToList
    End Function

    ''' <summary>
    ''' The CREATE TABLE statements of the tables as their database has them (columns with type,
    ''' identity, nullability and default, the primary key and the foreign keys), one after
    ''' another with a blank line between them, each after the tables of the list its foreign keys
    ''' reference (a CREATE TABLE fails when a table it references does not exist yet).
    ''' </summary>
    <Extension()>
    Function CreateTablesSydadexSql(tables As IEnumerable(Of TableInfo)) As String
        Dim ordered = tables.ReferencedFirst(Function(t) t.ForeignKeys.SelectMany(
                                                 Function(fk) tables.Where(Function(r) r.FullTableName.EsIgualA(fk.ReferencedTableIdentifier.FullName))))
        Return String.Join(Environment.NewLine & Environment.NewLine, ordered.Select(Function(t) t.CreateTableSydadexSql))
    End Function

    <Extension()>
    Function CreateTableSydadexSql(table As TableInfo) As String
        Dim columns = table.Columns.OrderBy(Function(c) c.Position).ToList
        ' A sequence's nextval (a PostgreSQL serial) is no default of the script: dropping the table drops its sequence.
        Dim definitions = columns.Select(Function(c) {c.ColumnName.EncorchetaSiToca, c.FullSqlType, If(c.IsIdentity, "IDENTITY", Nothing), c.NullNotNull,
                                                      If(c.ColumnDefault Is Nothing OrElse CStr(c.ColumnDefault).StartsWith("nextval("), Nothing,
                                                         $"DEFAULT {c.ColumnDefault}")}.SkipNulls.JoinSpace).ToList
        Dim pk = columns.Where(Function(c) c.IsPk).Select(Function(c) c.ColumnName.EncorchetaSiToca).ToList
        If pk.Count > 0 Then
            Dim name = If(String.IsNullOrEmpty(table.PrimaryKeyConstraintName), String.Empty, $"CONSTRAINT {table.PrimaryKeyConstraintName.EncorchetaSiToca} ")
            definitions.Add($"{name}PRIMARY KEY ({String.Join(", ", pk)})")
        End If
        definitions.AddRange(table.GetForeignKeys.Select(Function(fk) fk.SqlDescription))
        Return $"CREATE TABLE {table.FullTableName}({Environment.NewLine}{definitions.JoinCommaLines.Tabulado}{Environment.NewLine})"
    End Function

End Module
