Imports System.Runtime.CompilerServices
Imports System.Text
Imports Sydadex.Sql

''' <summary>Contains extension methods for the IForeignKey objects.</summary>
Public Module ExtensionesDeIForeignKey

    ''' <summary>Returns an extensive and detailed description of the IForeignKey.</summary>
    <Extension()>
    Public Function Description(fk As IForeignKey, originTableName As String) As String
        Dim sb As New StringBuilder
        ' The first line is the statement from SqlDescription.
        sb.AppendLine(fk.SqlDescription())
        sb.AppendLine(String.Format(Language.Literals.KeyNameColonParameter, fk.Name))
        sb.AppendLine()
        sb.AppendLine(String.Format(Language.Literals.SourceTableColonParameter, originTableName))
        sb.AppendLine(String.Format(Language.Literals.DestinationTableColonParameter, fk.ReferencedTableName))
        sb.AppendLine()
        sb.AppendLine(Language.Literals.FieldsColon)
        ' Column pairs are matched by position, bounded by ColumnNames. Null ColumnNames
        ' produces no field lines.
        For i As Integer = 0 To fk.ColumnNames.EmptyIfNull.Count - 1
            sb.AppendLine($"{fk.ColumnNames.ElementAt(i)}{vbTab} <->{vbTab}{fk.ReferencedColumnNames.ElementAt(i)}")
        Next
        sb.AppendLine()
        sb.AppendLine(String.Format(Language.Literals.SupportsNullsColonParameter, fk.IsNullable.SydadexSerialize))
        sb.AppendLine(String.Format(Language.Literals.UpdateRuleColonParameter, fk.UpdateRule))
        sb.AppendLine(String.Format(Language.Literals.DeleteRuleColonParameter, fk.DeleteRule))
        Return sb.ToString()
    End Function

    <Extension()>
    Public Function SqlDescription(fk As IForeignKey) As String
        ' Only the constraint name passes through EncorchetaSiToca. Column and table names are
        ' written exactly as stored.
        Return $"CONSTRAINT {fk.Name.EncorchetaSiToca} FOREIGN KEY ({fk.ColumnNames.JoinComma}) REFERENCES {fk.ReferencedTableName}({fk.ReferencedColumnNames.JoinComma})"
    End Function

    ''' <summary>Returns True if the fields are foreign keys.</summary>
    <Extension()>
    Public Function IsFK(fks As IEnumerable(Of IForeignKey), fieldName As String) As Boolean
        ' Because ForeignKeysOf is used, a field that is only part of a composite key returns
        ' False.
        Return fks.ForeignKeysOf(fieldName).Count > 0
    End Function

    ''' <summary>Returns the foreign keys where field is included.</summary>
    <Extension()>
    Public Function ForeignKeysOf(fks As IEnumerable(Of IForeignKey), fieldName As String) As IEnumerable(Of IForeignKey)
        ' Only single-column keys qualify, and a null fks gives an empty result.
        Return fks.EmptyIfNull _
                  .Where(Function(fk) fk.ColumnNames.EmptyIfNull.Count = 1 AndAlso fk.ColumnNames.Single.EsEquivalente(fieldName))
    End Function

    <Extension()>
    Public Function CreateSchemaIfNotExistsSql(schema As IIdentifier) As String
        ' This uses ToString of the identifier, whereas the other builders here use FullName.
        Return $"CREATE SCHEMA IF NOT EXISTS {schema.ToString().EncorchetaSiToca}"
    End Function

    <Extension()>
    Public Function DropSchemaSql(schema As IIdentifier) As String
        ' Unlike the other builders here, the text is passed through FreeSqlToSydadexSql
        ' before being returned.
        Return ("DROP SCHEMA " & schema.FullName).FreeSqlToSydadexSql
    End Function


    ''' <summary>Return the DDL statement to drop the specified ForeignKey.</summary>
    <Extension()>
    Public Function DropForeignKeySql(table As IIdentifier, constraintName As String) As String
        ' A foreign key is dropped as an ordinary constraint by its name.
        Return table.DropConstraintSql(constraintName)
    End Function

    ''' <summary>Return the DDL statement to drop the specified Column.</summary>
    <Extension()>
    Public Function DropColumnSql(table As IIdentifier, columnName As String)
        Return $"ALTER TABLE {table.FullName} DROP COLUMN {columnName.EncorchetaSiToca}"
    End Function

    ''' <summary>Return the DDL statement to drop the specified constraint.</summary>
    <Extension()>
    Public Function DropConstraintSql(table As IIdentifier, constraintName As String) As String
        Return $"ALTER TABLE {table.FullName} DROP CONSTRAINT {constraintName.EncorchetaSiToca}"
    End Function

    ''' <summary>Return the DDL statement to drop the specified View.</summary>
    <Extension()>
    Public Function DropViewSql(table As IIdentifier) As String
        Return $"DROP VIEW {table.FullName}"
    End Function

    ''' <summary>Return the DDL statement to drop the specified Table.</summary>
    <Extension()>
    Public Function DropTableSql(table As IIdentifier) As String
        Return $"DROP TABLE {table.FullName}"
    End Function

    <Extension()>
    Public Function SelectAllSql(table As IIdentifier) As String
        Return $"SELECT * FROM {table.FullName}"
    End Function

    ''' <summary>The rows of the table that meet the condition (all of them when it is Nothing).</summary>
    <Extension()>
    Public Function SelectAllSql(table As IIdentifier, where As IExpression) As String
        Return SelectAllSql(table) & WhereSql(where)
    End Function

    ''' <summary>The first rows of the table, at most top.</summary>
    <Extension()>
    Public Function SelectTopSql(table As IIdentifier, top As Integer) As String
        Return $"SELECT TOP ({top}) * FROM {table.FullName}"
    End Function

    <Extension()>
    Public Function SelectCountSql(table As IIdentifier) As String
        Return $"SELECT COUNT(*) AS [Count] FROM {table.FullName}"
    End Function

    ''' <summary>Deletes the rows of the table that meet the condition (all of them when it is Nothing).</summary>
    <Extension()>
    Public Function DeleteTableSql(table As IIdentifier, where As IExpression) As String
        Return (DeleteTableSql(table) & WhereSql(where)).NoTranslate
    End Function

    Private Function WhereSql(where As IExpression) As String
        Return If(where Is Nothing, String.Empty, $" WHERE {where.SydadexSql}")
    End Function

    <Extension()>
    Public Function DeleteTableSql(table As IIdentifier) As String
        ' NoTranslate is applied here, as in TruncateTableSql, ExecuteProcedureSql and the
        ' extended property statements, but not in the DROP or SELECT builders.
        Return $"DELETE FROM {table.FullName}".NoTranslate
    End Function

    ''' <summary>Return the DDL statement to truncate the specified IDataTable.</summary>
    <Extension()>
    Public Function TruncateTableSql(table As IIdentifier) As String
        Return $"TRUNCATE TABLE {table.FullName}".NoTranslate
    End Function

    <Extension()>
    Public Function DropTableIfExistsSql(table As IIdentifier) As String
        Return $"DROP TABLE IF EXISTS {table.FullName}"
    End Function

    <Extension()>
    Public Function DropViewIfExistsSql(table As IIdentifier) As String
        Return $"DROP VIEW IF EXISTS {table.FullName}"
    End Function

    <Extension()>
    Public Function CreateExtendedPropertyOnColumnSql(table As IIdentifier, propertyName As String, columnName As String) As String
        Return $"CREATE OR REPLACE EXTENDED PROPERTY {propertyName} ON COLUMN {table.FullName}({columnName})".NoTranslate
    End Function

    <Extension()>
    Public Function CreateExtendedPropertyOnColumnSql(table As IIdentifier, propertyName As String, columnName As String, value As IExpression) As String
        ' This appends " AS value" to the statement from the three-argument overload.
        Return CreateExtendedPropertyOnColumnSql(table, propertyName, columnName) + $" AS {value.SydadexSerialize}"
    End Function

    <Extension()>
    Public Function CreateExtendedPropertyOnDatabase(table As IIdentifier, propertyName As String, value As IExpression) As String
        Return $"CREATE OR REPLACE EXTENDED PROPERTY {propertyName} ON DATABASE AS {value.SydadexSerialize}"
    End Function

    ''' <summary>Return the DDL statement to execute the specified IStoredProcedure.</summary>
    <Extension()>
    Public Function ExecuteProcedureSql(procedureName As IIdentifier) As String
        Return $"EXEC {procedureName.FullName}".NoTranslate()
    End Function

    <Extension()>
    Public Function TryTableInfo(table As IIdentifier, ds As IDataSource) As TableInfo
        Return [Try](Function() ds.GetTableInfo(table), Nothing)
    End Function

    <Extension()>
    Public Function TryForeignKeysInfoOfColumn(table As IIdentifier, columnName As String, ds As IDataSource) As List(Of ForeignKeyInfo)
        ' A missing table info yields an empty list. Column names match case-insensitively,
        ' and unlike ForeignKeysOf, composite keys that include the column are returned.
        Return EmptyIfNull(table.TryTableInfo(ds)?.ForeignKeys).Where(Function(fk) fk.ColumnNames().ContainsInsensitive(columnName)).ToList()
    End Function

End Module
