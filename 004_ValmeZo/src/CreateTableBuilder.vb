Imports System.Text
Imports Sydadex.Sql

''' <summary>
''' Builds the T-SQL that creates a table with the columns of a query result, a DataTable or a
''' schema table (DbDataReader.GetSchemaTable). The table is created only when it does not exist.
''' </summary>
Public NotInheritable Class CreateTableBuilder

    ''' <summary>
    ''' Collation that makes text columns take the collation of the target database.
    ''' </summary>
    Public Const DatabaseDefaultCollation As String = "DATABASE_DEFAULT"

    Private Sub New()
    End Sub

    Public Shared Function GetCreateTable(data As DataTable, table As IIdentifier) As String
        Return GetCreateTable(data.GetSchemaDataTable(), table, Nothing)
    End Function

    Public Shared Function GetCreateTable(reader As IDataReader, table As IIdentifier) As String
        Return GetCreateTable(reader.GetSchemaTable(), table, Nothing)
    End Function

    ''' <summary>
    ''' Text columns get COLLATE DATABASE_DEFAULT, so a copy between servers with different
    ''' collations compares with the target's.
    ''' </summary>
    Public Shared Function GetCreateTableWithCollation(reader As IDataReader, table As IIdentifier) As String
        Return GetCreateTable(reader.GetSchemaTable(), table, DatabaseDefaultCollation)
    End Function

    Public Shared Function GetCreateTable(schema As DataTable, table As IIdentifier, collation As String) As String
        Dim columns = schema.Rows.Cast(Of DataRow)().
            Where(Function(row) Not IsHidden(row)).
            Select(Function(row) NameAndSqlType(row, collation)).ToList()
        Dim sb As New StringBuilder
        sb.AppendLine($"IF OBJECT_ID(N'{table.FullName.Replace("'", "''")}', N'U') IS NULL")
        sb.AppendLine($"CREATE TABLE {table.FullName} (")
        sb.AppendLine(String.Join("," & Environment.NewLine, columns.Select(Function(c) vbTab & c)))
        sb.Append(")")
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Column definition from a schema row: [name] type [COLLATE x] NULL | NOT NULL.
    ''' </summary>
    Public Shared Function NameAndSqlType(schemaRow As DataRow, collation As String) As String
        Dim name = CStr(schemaRow(Tecnologia.SchemaColumnName))
        Dim sqlType = Tecnologia.SqlType(schemaRow)
        Dim sb As New StringBuilder($"[{name.Replace("]", "]]")}] {sqlType}")
        If collation IsNot Nothing AndAlso IsText(sqlType) Then sb.Append($" COLLATE {collation}")
        Dim allowNull = Not schemaRow.Table.Columns.Contains("AllowDBNull") OrElse schemaRow.IsNull("AllowDBNull") OrElse CBool(schemaRow("AllowDBNull"))
        sb.Append(If(allowNull, " NULL", " NOT NULL"))
        Return sb.ToString()
    End Function

    Private Shared Function IsText(sqlType As String) As Boolean
        Dim t = sqlType.ToLowerInvariant()
        Return t.StartsWith("char") OrElse t.StartsWith("varchar") OrElse t.StartsWith("nchar") OrElse
               t.StartsWith("nvarchar") OrElse t = "text" OrElse t = "ntext"
    End Function

    ''' <summary>
    ''' Key columns that the provider adds to describe a query (browse mode) are not part of the
    ''' result.
    ''' </summary>
    Private Shared Function IsHidden(row As DataRow) As Boolean
        Return row.Table.Columns.Contains("IsHidden") AndAlso Not row.IsNull("IsHidden") AndAlso CBool(row("IsHidden"))
    End Function

End Class
