Imports ValmeZo
Imports Sydadex.Sql

''' <summary>
''' The engine's log table rows, written with the SQL builders.
''' </summary>
Public Class LogTableTests

    Private Shared Function TSql(request As CronoSqlExecutionRequest) As String
        Dim sql = Text.RegularExpressions.Regex.Replace(request.SQL, "'[0-9T:. -]+'", "'date'")
        Return Text.RegularExpressions.Regex.Replace(sql, "\s+", " ").Trim()
    End Function

    ''' <summary>
    ''' The log table is read from SQL Server's catalog and its new row's id comes back through
    ''' SCOPE_IDENTITY, so it is SQL Server's alone: its T-SQL is checked as text, sent to a source
    ''' no driver reaches (each request is recorded before the connection fails).
    ''' </summary>
    <Fact>
    Public Sub AnActionRunWithALogTableWritesItsStartAndEndRows()
        Dim info As New DataTable
        For Each item In [Enum].GetNames(GetType(SydadexViews.LogTable))
            info.Columns.Add(item)
        Next
        info.Rows.Add("logtests", "Log", "Id", "ParentId", "RootId", "StartDate", "EndDate", "Description", "RowsCount", "MessageError", "UserName", "Spid")
        Dim log As New LogTableInfo(info.Rows(0), New DatasourceGeneric With {.ConnectionString = "Driver={No such driver}"})
        Dim action As New ExecuteNonQueryAction("SELECT 1") With {.LogTable = log}

        Assert.ThrowsAny(Of Exception)(Sub() Call New EngineContext().Execute(action))
        Assert.Null(action.DbLogId)
        Dim start = CronoSqlExecutionRequest.AllRequests.Last(Function(r) r.CronoSql IsNot Nothing AndAlso r.CronoSql.Contains("[logtests]"))
        ' The insert and SELECT SCOPE_IDENTITY() reach the connection as one command, so they share a scope.
        Assert.Equal(Assert.Single(start.CronoSql.Transpile()), start.SQL)
        Assert.Equal("INSERT [logtests].[Log] ([StartDate], [Description]) SELECT 'date', 'SELECT 1' SELECT SCOPE_IDENTITY();", TSql(start))

        ' The id SCOPE_IDENTITY gives the start row (LogStart stores it in the action).
        action.DbLogId = 7
        action.RowCount = 3
        Assert.ThrowsAny(Of Exception)(Sub() log.LogEnd(action))
        Dim [end] = CronoSqlExecutionRequest.AllRequests.Last(Function(r) r.CronoSql IsNot Nothing AndAlso r.CronoSql.Contains("[logtests]"))
        ' The run failed (no driver), so the end row takes the error too.
        Assert.StartsWith("UPDATE [logtests].[Log] SET [EndDate] = 'date', [RowsCount] = 3, [MessageError] = 'ERROR: ", TSql([end]))
        Assert.EndsWith("' WHERE [Id] = 7", TSql([end]))
    End Sub

End Class
