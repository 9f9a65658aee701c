' Builds the lists of Wpf.Comando entries offered for a parsed SQL statement, and opens a
' statement's file in the editor. Comandos always starts with an "OpenInEditor" entry and then
' asks ComandosEspecificosPorTipo, which picks a table/view, procedure or function builder by
' runtime type. The table/view builder adds shared query entries and then table-only or view-only
' ones. Nothing entries are placed between groups. Each action builds its execution handler from
' the options only when it is invoked, so building a list runs no SQL.
Imports ValmeZo
Imports ValmeZo.Language.Literals
Imports Sydadex.Sql
Imports System.Windows


Namespace View
Public Module ExtensionesDeStatementInfo
    Public Miliseconds As Integer = 0
    <Runtime.CompilerServices.Extension>
    Public Sub OpenInEditor(stmInfo As StatementInfo)
        ' A Nothing statement is ignored, so no file is opened.
        If stmInfo Is Nothing Then Exit Sub
        ' The line number is Nothing when the statement has no location.
        CType(Application.Current?.MainWindow, MainWindow).MainViewModel.AbrirFichero(stmInfo.SydadexFile, stmInfo.Location?.LineNumber)
    End Sub
    <Runtime.CompilerServices.Extension>
    Public Function Comandos(instruccion As StatementInfo) As IEnumerable(Of Wpf.Comando)
        ' Uses the default execution options of the statement's own project.
        Return instruccion.Comandos(DefaultExecutionOptions(instruccion.Project))
    End Function
    <Runtime.CompilerServices.Extension>
    Public Function Comandos(instruccion As StatementInfo, executionOptions As ProjectExecutionOptions) As IEnumerable(Of Wpf.Comando)
        Dim lista = {
            New Wpf.Comando(GoToDefinition, Sub() instruccion.OpenInEditor()) With {.Id = "OpenInEditor"}
        }.AsEnumerable
        Dim comandosEspecificos = ComandosEspecificosPorTipo(instruccion, executionOptions)
        ' Statements of any type not handled by ComandosEspecificosPorTipo get only the
        ' open-in-editor entry.
        If comandosEspecificos IsNot Nothing Then
            lista = lista.Concat(comandosEspecificos)
        End If
        Return lista
    End Function
    Private Function ComandosEspecificosPorTipo(instruccion As StatementInfo, executionOptions As ProjectExecutionOptions) As IEnumerable(Of Wpf.Comando)
        ' The first matching type wins; any other statement type yields Nothing.
        If TypeOf instruccion Is TableOrViewStatementInfo Then
            Return TableBaseCommands(instruccion, executionOptions)
        ElseIf TypeOf instruccion Is ProcedureStatementInfo Then
            Return ComandosProcedimientos(instruccion, executionOptions)
        ElseIf TypeOf instruccion Is FunctionStatementInfo Then
            Return ComandosFunciones(instruccion, executionOptions)
        Else
            Return Nothing
        End If
    End Function
    Private Function TableBaseCommands(t As TableOrViewStatementInfo, executionOptions As ProjectExecutionOptions) As IEnumerable(Of Wpf.Comando)
        ' The lambdas capture t and executionOptions, so each invocation creates a fresh execution
        ' handler and builds its SQL from the table identifier at that moment.
        Dim comandos = {
            New Wpf.Comando(UsesInCatalogs, Sub() PanelTableReferencesInCatalogs.Show(t)),
            Nothing,
            New Wpf.Comando(Literals.ShowValues, Sub() executionOptions.CreateExecutionHandler.ExecuteQuery(t.MainIdentifier.SelectAllSql(Nothing))) With {.Icono = Wpf.Recursos.BitmapImage("/Resources/img/16x16/view.png")},
            New Wpf.Comando(ShowValuesParenthesesOnlyThousandRows, Sub() executionOptions.CreateExecutionHandler.ExecuteQuery(t.MainIdentifier.SelectTopSql(1000))) With {.Icono = Wpf.Recursos.BitmapImage("/Resources/img/16x16/view.png")},
            New Wpf.Comando(CountValues, Sub() executionOptions.CreateExecutionHandler.ExecuteQuery(t.MainIdentifier.SelectCountSql)),
            New Wpf.Comando(ShowStatistics, Sub() executionOptions.CreateExecutionHandler.ShowStatistics(New Wpf.Paneles.PanelDataTableStatisticsOptions With {.TableName = t.MainIdentifier.FullName})) With {.Icono = Wpf.Recursos.BitmapImage("/Resources/img/16x16/document_pulse.png")},
            Nothing}
        ' Any TableOrViewStatementInfo that is not a TableStatementInfo goes to ComandosVistas,
        ' which takes a ViewStatementInfo.
        If TypeOf t Is TableStatementInfo Then Return comandos.Concat(ComandosTablas(t, executionOptions))
        Return comandos.Concat(ComandosVistas(t, executionOptions))
    End Function
    Private Function ComandosTablas(tabla As TableStatementInfo, executionOptions As ProjectExecutionOptions) As IEnumerable(Of Wpf.Comando)
        ' Starts from an empty array so every group below can be appended with Concat.
        Dim comandos As IEnumerable(Of Wpf.Comando) = New Wpf.Comando() {}
        comandos = comandos.Concat({
            New Wpf.Comando("DELETE TABLE", Sub() executionOptions.CreateExecutionHandler.ExecuteNonQuery(tabla.MainIdentifier.DeleteTableSql(Nothing))),
            New Wpf.Comando("TRUNCATE TABLE", Sub() executionOptions.CreateExecutionHandler.ExecuteNonQuery(tabla.MainIdentifier.TruncateTableSql)),
            New Wpf.Comando("DROP TABLE", Sub() DropTable(tabla, executionOptions)),
            New Wpf.Comando("DROP COLUMN", Sub() executionOptions.CreateExecutionHandler.DropTableColumns(tabla)),
            New Wpf.Comando("DROP CONSTRAINT", Sub() executionOptions.CreateExecutionHandler.DropTableConstraints(tabla)),
            New Wpf.Comando("DROP INDEX", Sub() executionOptions.CreateExecutionHandler.DropTableIndexes(tabla)),
            SetAsExecuteCommand(New Wpf.Comando(ExecuteLoad, Sub() executionOptions.CreateExecutionHandler.ExecuteInteractive(New ExecuteProcedureAction(tabla.MainIdentifier.DefaultLoadProcedureName)))),
            New Wpf.Comando(ShowLoadsHistory, Sub() executionOptions.Project.ExecuteLastLogsQuery(tabla.MainIdentifier.DefaultLoadProcedureName, executionOptions)) With {.Id = "LastLogs", .Icono = Wpf.Recursos.BitmapImage("/Resources/img/16x16/document_chart.png")},
            New Wpf.Comando(ShowDiagram, Sub() PanelTableDiagram.Show(tabla, executionOptions)) With {.Icono = Wpf.Recursos.BitmapImage("/Resources/img/16x16/branch.png")}
            })

        ' Finds every procedure in the project that uses this table. For two such procedures the
        ' list ends with one Nothing entry and two nested entries, each named after its procedure
        ' and holding that procedure's own command list.
        Dim procedimientos = tabla.Project.AllProcedures.ToList.Where(Function(proc) proc.UsaLaTabla(tabla)).ToList
        If procedimientos.Count > 0 Then
            ' The Nothing entry is added only when at least one procedure was found.
            comandos = comandos.Concat(New Wpf.Comando() {Nothing})
            For Each proc In procedimientos
                comandos = comandos.Concat({New Wpf.Comando(proc.Name, proc.Comandos(executionOptions)) With {.Icono = proc.Icon.ToImageSource}})
            Next
        End If
        Return comandos
    End Function
    Private Function ComandosVistas(vista As ViewStatementInfo, executionOptions As ProjectExecutionOptions) As IEnumerable(Of Wpf.Comando)
        Dim comandos = {
            New Wpf.Comando("DROP VIEW", Sub() executionOptions.CreateExecutionHandler.ExecuteNonQuery(String.Format(DropViewParameter, vista.Name)))
            }
        Return comandos
    End Function
    Private Function ComandosProcedimientos(procedimiento As ProcedureStatementInfo, executionOptions As ProjectExecutionOptions) As IEnumerable(Of Wpf.Comando)
        Dim comandos As IEnumerable(Of Wpf.Comando) = {
            New Wpf.Comando(DeployFlow, Sub() executionOptions.CreateExecutionHandler.ExecuteInteractive(New DeployProceduresAction(procedimiento)), Function() procedimiento.EsWorkflow) With {.BindVisibility = True},
            SetAsExecuteCommand(New Wpf.Comando("EXECUTE", Sub() executionOptions.CreateExecutionHandler.ExecuteInteractive(New ExecuteProcedureAction(procedimiento))))
            }
        ' Only the main procedure gets the deploy-project entry, set between two Nothing entries.
        If procedimiento.IsMain Then
            comandos = comandos.Concat({Nothing, New Wpf.Comando(DeployProject, Sub() procedimiento.Project.Deploy(executionOptions)), Nothing})
        End If

        comandos = comandos.Concat({New Wpf.Comando("DROP PROCEDURE", Sub() executionOptions.CreateExecutionHandler.ExecuteNonQuery(String.Format("DROP PROCEDURE {0}", procedimiento.Name)))})
        comandos = comandos.Concat({New Wpf.Comando(ShowDiagram, Sub() Wpf.Paneles.VentanaBase.MostrarVentana(New PanelDiagram(procedimiento)))})

        Return comandos
    End Function
    Private Function ComandosFunciones(funcion As FunctionStatementInfo, executionOptions As ProjectExecutionOptions) As IEnumerable(Of Wpf.Comando)
        ' The leading Nothing separates the DROP FUNCTION entry from the open-in-editor entry.
        Dim comandos = {
            Nothing,
            New Wpf.Comando("DROP FUNCTION", Sub() executionOptions.CreateExecutionHandler.ExecuteNonQuery(String.Format("DROP FUNCTION {0}", funcion.Name)))
            }
        Return comandos
    End Function

    Private Sub DropTable(tabla As TableStatementInfo, executionOptions As ProjectExecutionOptions)
        ' With UseCurrentEnvironment the data source comes from the table's project (Nothing if
        ' the table or project is Nothing); otherwise the one in the options is used.
        Dim ds = If(executionOptions.UseCurrentEnvironment, tabla?.Project?.Datasource(), executionOptions.DataSource)
        Dim id = tabla.MainIdentifier
        executionOptions.CreateExecutionHandler.ExecuteInteractive(New DropTableAction(id, ds))
    End Sub

    <Runtime.CompilerServices.Extension>
    Public Function NameToIdentifier(instruccion As StatementInfo) As IIdentifier
        ' Splits the invariant name on dots while respecting brackets. The last part is the entity
        ' and the one before it the schema. Any earlier parts are dropped, so "db.dbo.Clientes"
        ' gives "[dbo].[Clientes]". A one-part name gives a Nothing schema, which String.Format
        ' writes as empty, so "Clientes" gives "[].[Clientes]".
        Dim doNames = instruccion.NameInvariant.DividePorPuntosConsiderandoCorchetes
        Dim entityName = doNames.Last
        Dim schemaDMName = If(doNames.Count > 1, doNames.ElementAt(doNames.Count - 2), Nothing)
        Return String.Format("[{0}].[{1}]", schemaDMName, entityName).ToIdentifier
    End Function
End Module
End Namespace
