Imports System.IO
Imports ValmeZo
Imports Sydadex.Sql
Imports Sydadex.Etl

''' <summary>
''' The engine's log table rows (written with the SQL builders) and the deploy of a flow with the
''' active environment's variables.
''' </summary>
Public Class LogTableTests
    Implements IDisposable

    Private ReadOnly Folders As New List(Of DirectoryInfo)
    Private ReadOnly Opened As New List(Of Proyecto)

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In Opened
            p.ClearResources()
            p.FileWatcher.Dispose()
        Next
        For Each folder In Folders
            Try
                folder.Delete(True)
            Catch ex As IOException
            End Try
        Next
    End Sub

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
        Dim start = CronoSqlExecutionRequest.AllRequests.Last(Function(r) r.CronoSql.Contains("[logtests]"))
        Assert.Equal("INSERT [logtests].[Log] ([StartDate], [Description]) SELECT 'date', 'SELECT 1' SELECT SCOPE_IDENTITY()", TSql(start))

        ' The id SCOPE_IDENTITY gives the start row (LogStart stores it in the action).
        action.DbLogId = 7
        action.RowCount = 3
        Assert.ThrowsAny(Of Exception)(Sub() log.LogEnd(action))
        Dim [end] = CronoSqlExecutionRequest.AllRequests.Last(Function(r) r.CronoSql.Contains("[logtests]"))
        ' The run failed (no driver), so the end row takes the error too.
        Assert.StartsWith("UPDATE [logtests].[Log] SET [EndDate] = 'date', [RowsCount] = 3, [MessageError] = 'ERROR: ", TSql([end]))
        Assert.EndsWith("' WHERE [Id] = 7", TSql([end]))
    End Sub

    <Fact>
    Public Sub FlowDeployReplacesTheActiveEnvironmentsVariables()
        Dim dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "logtable-" & Guid.NewGuid().ToString("N")))
        Folders.Add(dir)
        Proyecto.CreateProject(dir, New DatasourceSqlServer With {.Server = "localhost", .DatabaseName = "Deploy"}, copyDemoProject:=False)
        File.WriteAllText(Path.Combine(dir.FullName, "Procedures", "LoadOrders.sql"), "CREATE PROCEDURE $(Schema).LoadOrders AS" & vbLf & "SELECT Id FROM $(Schema).Orders;")
        Dim p = Proyecto.Read(dir)
        Opened.Add(p)
        Dim environment = p.Entornos.First()
        environment.Variables.Add(New Replacement("$(Schema)", "etl"))
        p.EntornoActivo = environment

        Dim deployed = Assert.Single(New DeployProceduresAction(p, New Workflow(WorkflowType.Paquete) With {.ProcedureName = "etl.LoadOrders"}).SubActions)
        Dim sql = New SydadexSqlExecutionRequest(CType(CObj(deployed).Instruction, IStatement), p.EngineContext).SQL
        Assert.Contains("PROCEDURE etl.LoadOrders", sql)
        Assert.Contains("FROM etl.Orders", sql)

        p.Entornos.Duplicar(environment)
        p.Entornos.Last().Variables = {New Replacement("$(Schema)", "stage")}.ToList
        p.EntornoActivo = p.Entornos.Last()
        deployed = Assert.Single(New DeployProceduresAction(p, New Workflow(WorkflowType.Paquete) With {.ProcedureName = "stage.LoadOrders"}).SubActions)
        Assert.Contains("FROM stage.Orders", New SydadexSqlExecutionRequest(CType(CObj(deployed).Instruction, IStatement), p.EngineContext).SQL)
    End Sub

End Class
