Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports ValmeZo
Imports Sydadex.Sql

''' <summary>
''' T-SQL that reads the engine's log table (the table whose columns carry the extended property
''' Crono$Audit, as LogTableInfo writes it) for the runs of a procedure, table load or workflow.
''' The name is passed to the query as the parameter @Name of sp_executesql; a run matches when
''' its description contains the name. Each text is one EXEC statement declaring its result set,
''' so the engine sends it as one request and reads its rows (a report runs each statement apart).
''' </summary>
Public Module ExtensionesDeLastLogs

    ''' <summary>
    ''' The log rows of the table's load procedure; see LastLogsSql(String).
    ''' </summary>
    <Extension>
    Public Function LastLogsSql(table As IIdentifier) As String
        Return table.DefaultLoadProcedureName.LastLogsSql
    End Function

    ''' <summary>
    ''' The last 100 log rows whose description contains the name, newest first: Id, ParentId,
    ''' Description, StartDate, EndDate, RowsCount, MessageError and Seconds.
    ''' </summary>
    <Extension>
    Public Function LastLogsSql(name As String) As String
        Return LogQuerySql(name,
            LogsCte & " SELECT TOP (100) *, DATEDIFF(second, StartDate, EndDate) AS Seconds FROM Logs " &
            "WHERE CHARINDEX(@Name, Description) > 0 ORDER BY StartDate DESC",
            LogColumns & ", RowsCount bigint NULL, MessageError nvarchar(max) NULL, Seconds int NULL")
    End Function

    ''' <summary>
    ''' The last run whose description contains the name, with every action run within it (through
    ''' ParentId), in start order: Id, ParentId, Description, StartDate, EndDate, MessageError, the
    ''' columns the Gantt report reads.
    ''' </summary>
    <Extension>
    Public Function LastLogGanttSql(name As String) As String
        Return LogQuerySql(name,
            "DECLARE @Id bigint; " &
            LogsCte & " SELECT TOP (1) @Id = Id FROM Logs WHERE CHARINDEX(@Name, Description) > 0 ORDER BY StartDate DESC; " &
            LogsCte & ", Run AS (SELECT Id, ParentId, Description, StartDate, EndDate, MessageError FROM Logs WHERE Id = @Id " &
            "UNION ALL SELECT l.Id, l.ParentId, l.Description, l.StartDate, l.EndDate, l.MessageError FROM Logs AS l JOIN Run AS r ON l.ParentId = r.Id) " &
            "SELECT * FROM Run ORDER BY StartDate OPTION (MAXRECURSION 0)",
            LogColumns & ", MessageError nvarchar(max) NULL")
    End Function

    ''' <summary>The first columns of both result sets, as WITH RESULT SETS declares them.</summary>
    Private Const LogColumns As String =
        "Id bigint NULL, ParentId bigint NULL, Description nvarchar(max) NULL, StartDate datetime2 NULL, EndDate datetime2 NULL"

    ''' <summary>
    ''' The log table's rows under the names the reports use; {Column} marks are filled with the
    ''' table's own column names when the query runs.
    ''' </summary>
    Private Const LogsCte As String =
        "WITH Logs AS (SELECT {Id} AS Id, {ParentId} AS ParentId, {Description} AS Description, {StartDate} AS StartDate, " &
        "{EndDate} AS EndDate, {RowsCount} AS RowsCount, {MessageError} AS MessageError FROM {Table})"

    ''' <summary>
    ''' A batch that finds the log table, writes the query with its column names and runs it with
    ''' @Name; the batch runs through sp_executesql with the name as @Name, its rows declared by
    ''' resultSet. A column the table does not have reads as NULL.
    ''' </summary>
    Private Function LogQuerySql(name As String, query As String, resultSet As String) As String
        Dim columns As New Dictionary(Of String, String) From {
            {"Table", "QUOTENAME(SchemaName) + N'.' + QUOTENAME(TableName)"},
            {"Id", "QUOTENAME(AuditIdColumn)"},
            {"Description", "QUOTENAME(AuditDescriptionColumn)"},
            {"StartDate", "QUOTENAME(AuditStartDateColumn)"},
            {"ParentId", "ISNULL(QUOTENAME(AuditParentIdColumn), N'NULL')"},
            {"EndDate", "ISNULL(QUOTENAME(AuditEndDateColumn), N'NULL')"},
            {"RowsCount", "ISNULL(QUOTENAME(AuditRowsCountColumn), N'NULL')"},
            {"MessageError", "ISNULL(QUOTENAME(AuditMessageErrorColumn), N'NULL')"}}
        ' The query becomes a T-SQL string expression: its text as N'...' literals, each mark as
        ' the expression giving that column's quoted name.
        Dim parts = Regex.Split(query, "\{(\w+)\}")
        Dim expression = String.Join(" + ", parts.Select(Function(part, i) If(i Mod 2 = 1, columns(part), SqlLiteral(part))))
        Dim batch = String.Join(vbCrLf, {
            "DECLARE @Sql nvarchar(max);",
            $"SELECT TOP (1) @Sql = {expression} FROM ({SydadexViews.Definition(SydadexViews.Prefix & NameOf(CronoViewName.LogTable))}) AS LogTable;",
            "IF @Sql IS NULL RAISERROR(N'The database has no log table.', 16, 1);",
            "ELSE EXEC sp_executesql @Sql, N'@Name nvarchar(4000)', @Name = @Name;"})
        Return $"EXEC sp_executesql {SqlLiteral(batch)}, N'@Name nvarchar(4000)', @Name = {SqlLiteral(name)}" & vbCrLf &
               $"WITH RESULT SETS (({resultSet}))"
    End Function

    Private Function SqlLiteral(text As String) As String
        Return "N'" & If(text, String.Empty).Replace("'", "''") & "'"
    End Function

End Module
