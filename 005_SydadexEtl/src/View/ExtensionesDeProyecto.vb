' Adds project-level execution helpers. They build a ProjectExecutionHandler from
' ProjectExecutionOptions and then run queries, non-queries, interactive engine actions or
' deployment through it. Four ExecutionHandler overloads differ only in the options they build.
' Without a data source they pass True as the second constructor argument; with one they pass
' False and set DataSource, and each can attach OnCompleteAction. The log and Gantt reports first
' require an active environment, then open PanelReport with an EtlReport.
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel.Paneles

Namespace View
Module ExtensionesDeProyecto

    <System.Runtime.CompilerServices.Extension>
    Public Sub ExecuteQuery(project As Proyecto, sydadexSql As String)
        project.ExecutionHandler.ExecuteQuery(sydadexSql)
    End Sub

    <System.Runtime.CompilerServices.Extension>
    Public Sub ExecuteLastLogsQuery(project As Proyecto, procedureName As String)
        ' Falls back to DefaultExecutionOptions, so the report runs with the same options as the
        ' parameterless ExecutionHandler.
        project.ExecuteLastLogsQuery(procedureName, project.DefaultExecutionOptions)
    End Sub
    <System.Runtime.CompilerServices.Extension>
    Public Sub ExecuteLastLogsQuery(project As Proyecto, procedureName As String, executionOptions As ProjectExecutionOptions)
        ' Nothing is shown when no environment is active; the user gets an error box instead.
        If CheckAndNotifyActiveEnvironment(project) Then
            ' The report is named after the procedure, runs the procedure's LastLogsSql and is
            ' displayed as a plain table.
            Dim report = New EtlReport With {.Name = procedureName, .SydadexSql = procedureName.LastLogsSql, .VisualizationMode = EtlReportVisualizationMode.OnlyTable}
            PanelReport.Show(report, executionOptions)
        End If
    End Sub

    <System.Runtime.CompilerServices.Extension>
    Public Sub ShowGantt(project As Proyecto, procedureName As String)
        If CheckAndNotifyActiveEnvironment(project) Then
            ' The Gantt options map result columns by name, so LastLogGanttSql must return Id,
            ' ParentId, Description, StartDate, EndDate and MessageError for the chart to find
            ' them.
            PanelReport.Show(New EtlReport With {
                .Name = procedureName,
                .SydadexSql = procedureName.LastLogGanttSql,
                .VisualizationMode = EtlReportVisualizationMode.Gantt,
                .VisualizationOptions = New GanttEtlOptions With {
                    .IdColumn = "Id",
                    .ParentIdColumn = "ParentId",
                    .NameColumn = "Description",
                    .StartDateColumn = "StartDate",
                    .EndDateColumn = "EndDate",
                    .ErrorColumn = "MessageError"
                }
            },
                project.DefaultExecutionOptions)
        End If
    End Sub
    <System.Runtime.CompilerServices.Extension>
    Public Sub ExecuteNonQuery(project As Proyecto, sydadexSql As String)
        project.ExecutionHandler.ExecuteNonQuery(sydadexSql)
    End Sub

    <System.Runtime.CompilerServices.Extension>
    Public Sub ExecuteInteractive(project As Proyecto, action As EngineAction)
        project.ExecutionHandler.ExecuteInteractive(action)
    End Sub
    <System.Runtime.CompilerServices.Extension>
    Public Function DefaultExecutionOptions(p As Proyecto) As ProjectExecutionOptions
        ' A new options object is built on every call, so changes made to one never reach later
        ' handlers.
        Return New ProjectExecutionOptions(p, True)
    End Function
    <System.Runtime.CompilerServices.Extension>
    Public Function ExecutionHandler(p As Proyecto) As ProjectExecutionHandler
        Return New ProjectExecutionHandler(p.DefaultExecutionOptions)
    End Function
    <System.Runtime.CompilerServices.Extension>
    Public Function ExecutionHandler(p As Proyecto, ds As IDataSource) As ProjectExecutionHandler
        ' Data-source variant passes False, unlike the overloads without a data source.
        Return New ProjectExecutionHandler(New ProjectExecutionOptions(p, False) With {.DataSource = ds})
    End Function
    <System.Runtime.CompilerServices.Extension>
    Public Function ExecutionHandler(p As Proyecto, onComplete As Action(Of ExecutionStatus)) As ProjectExecutionHandler
        Return New ProjectExecutionHandler(New ProjectExecutionOptions(p, True) With {.OnCompleteAction = onComplete})
    End Function
    <System.Runtime.CompilerServices.Extension>
    Public Function ExecutionHandler(p As Proyecto, ds As IDataSource, onComplete As Action(Of ExecutionStatus)) As ProjectExecutionHandler
        Return New ProjectExecutionHandler(New ProjectExecutionOptions(p, False) With {.OnCompleteAction = onComplete, .DataSource = ds})
    End Function
    <System.Runtime.CompilerServices.Extension>
    Public Sub Deploy(p As Proyecto, executionOptions As ProjectExecutionOptions)
        ' The caller supplies the options, so the deployment can target options other than the
        ' defaults.
        executionOptions.CreateExecutionHandler.ExecuteInteractive(New DeployProjectAction(p))
    End Sub
    <System.Runtime.CompilerServices.Extension>
    Public Function CheckAndNotifyActiveEnvironment(pyto As Proyecto) As Boolean
        ' The null-conditional access means a Nothing project is also rejected with the same
        ' error.
        If pyto?.EntornoActivo Is Nothing Then UserInteraction.BoxError(Literals.AnEnvironmentMustBeSelected) : Return False
        Return True
    End Function

End Module
End Namespace
