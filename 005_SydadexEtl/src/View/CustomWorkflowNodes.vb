' Shows workflow-bearing job files, and the workflows inside them, as a tree of nodes, each with
' its own context commands. NodeWorkflowFile reads its top-level workflows once, either from the
' list passed to its constructor or from the file itself. It wraps each workflow in a
' NodeWorkflow, which builds its own children from the workflow's Items in the same way.
' NodeWorkflow adds a run-from-here command that rebuilds a call from its sibling nodes.
' NodeBulkJobFile lists a bulk action's tables and refreshes itself after its properties panel is
' confirmed.
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel
Imports DorsaVel.Paneles
Imports System.Windows.Controls
Imports System.Windows.Media

Namespace View
    Public Class NodeWorkflowFile
        Inherits NodoArchivo
        Public Property WorkFlows As IEnumerable(Of Workflow)
        Public ReadOnly Property ActionName As String
        ''' <summary>
        ''' Set only while children are read, and only when the file holds exactly one unnamed
        ''' CallAction workflow; the deploy command depends on it.
        ''' </summary>
        Private SingleWorkflow As Workflow
        Private LastExecutionGanttCommand As New Comando(ValmeZo.Language.Literals.ShowGanttDiagram, Sub() Project.ShowGantt(ActionName)) With {
                    .Icono = Recursos.BitmapImage("/Resources/img/16x16/document_chart.png")}
        Private LastLogsCommand As New Comando(ValmeZo.Language.Literals.ShowLoadsHistory, Sub() Project.ExecuteLastLogsQuery(ActionName)) With {
                    .Id = "LastLogs",
                    .Icono = Recursos.BitmapImage("/Resources/img/16x16/document_chart.png")}
        ''' <summary>
        ''' The can-execute test reads SingleWorkflow, so the command is not runnable until children
        ''' have been read and the single-wrapper case was found.
        ''' </summary>
        Private DeploySingleWorkflowCommand As New Comando(ValmeZo.Language.Literals.DeployFlow,
                                                           Sub() Project.ExecuteInteractive(New DeployProceduresAction(Project, SingleWorkflow)),
                                                           Function() SingleWorkflow IsNot Nothing) With {
                            .BindVisibility = True}

        Public Sub New(file As IO.FileInfo, wfs As IEnumerable(Of Workflow), actionName As String, p As Proyecto)
            MyBase.New(p, file)
            Me.ActionName = actionName
            Me.WorkFlows = wfs
            AutoLeerHijos = True
            ' An identity cast, because GetWorkflowsNodes already yields finished NodeWorkflow
            ' instances.
            ConstructorNodos = Function(n) DirectCast(n, Nodo)
            ObtenedorHijos = AddressOf GetWorkflowsNodes
            ' The Nothing entries sit between the inherited commands and each new group.
            Comandos = Comandos.Concat(
                                {Nothing,
                                 LastLogsCommand, LastExecutionGanttCommand,
                                Nothing,
                                DeploySingleWorkflowCommand,
                                ActualizarCommand})
        End Sub

        ''' <summary>
        ''' Resets SingleWorkflow on every read, so a reread after the file changes cannot keep a
        ''' stale deploy target.
        ''' </summary>
        Private Iterator Function GetWorkflowsNodes() As IEnumerable(Of NodeWorkflow)
            Me.SingleWorkflow = Nothing
            Dim wfs = Me.WorkFlows
            ' The constructor-supplied list is used only once; every later read, such as a
            ' refresh, goes back to the file.
            Me.WorkFlows = Nothing
            If wfs Is Nothing Then wfs = FileInfo.TryGetWorkflows.ToList
            ' Example: a file whose only workflow is a nameless CallAction with three items shows
            ' those three items as children and remembers the wrapper for deployment, instead of
            ' showing one wrapper node.
            If wfs.Count = 1 AndAlso wfs.Single.WorkflowType = WorkflowType.CallAction AndAlso wfs.Single.Name.IsNullOrEmpty Then
                Me.SingleWorkflow = wfs.Single
                wfs = wfs.Single.Items
            End If

            ' EmptyIfNull covers an unwrapped CallAction whose Items is Nothing.
            For Each wf In wfs.EmptyIfNull
                Yield New NodeWorkflow(wf, Me.FileInfo, Project)
            Next
        End Function

    End Class

    Public Class NodeWorkflow
        Inherits Nodo
        Private ReadOnly Workflow As Workflow
        Private ReadOnly Project As Proyecto

        Public Sub New(wf As Workflow, file As IO.FileInfo, p As Proyecto)
            Me.Workflow = wf
            Project = p
            ' Nameless workflows fall back to their upper-cased type name; several types below
            ' override this text.
            Me.Texto = If(wf.Name.IsNullOrEmpty, wf.WorkflowType.ToString.ToUpperInvariant, wf.Name)
            Me.Icono = wf.Icon(p)
            Dim cmds = wf.Commands(file, p, Me)
            If wf.Items.IsNotNullOrEmpty Then
                Me.CollapseAllCommand.Name = ValmeZo.Language.Literals.Collapse
                cmds = cmds.Concat({Nothing, Me.CollapseAllCommand})
            End If
            MyBase.Comandos = cmds.ToList
            ' Double-click runs the workflow's own command with id "OpenInEditor", found among the
            ' commands it supplied.
            ComandoDobleClick = Wpf.ExtensionesDeComando.FindCommandById(MyBase.Comandos, "OpenInEditor")
            ' Both helpers insert right after the EXECUTE command, so calling them in this order
            ' leaves run-from-here ahead of the history entry.
            AddLastLogsCommand()
            AddExecuteFromHereCommand()
            If wf.WorkflowType = WorkflowType.ExecuteFile Then
                Me.Texto = wf.File.Name
                If Not wf.File.Exists Then
                    ' Red text marks a referenced file that does not exist on disk.
                    Me.Foreground = Brushes.Red
                End If
            ElseIf wf.WorkflowType = WorkflowType.Paquete Then
                Me.Texto = wf.Procedure.FullName
            ElseIf wf.WorkflowType = WorkflowType.ExecuteTable Then
                Me.Texto = wf.Table.FullName
            ElseIf wf.WorkflowType = WorkflowType.BulkTable Then
                Me.Texto = $"BULK {wf.Table.FullName}".NoTranslate
            End If

            AutoExpandir = True
            AutoLeerHijos = True
            ' Children are the workflow's Items, each wrapped recursively with the same file and
            ' project.
            ConstructorNodos = Function(item) New NodeWorkflow(DirectCast(item, Workflow), file, p)
            ObtenedorHijos = Function() wf.Items
        End Sub

        ''' <summary>
        ''' The can-execute test requires a parent with more than one item, since running from a
        ''' lone node would equal running that node alone.
        ''' </summary>
        Private Sub AddExecuteFromHereCommand()
            Dim cmds = Me.Comandos.ToList
            Dim cmdexe = Wpf.ExtensionesDeComando.FindCommandById(Me.Comandos, "EXECUTE")
            Dim cmd = New Comando(ValmeZo.Language.Literals.ExecuteFromHere,
                                  AddressOf Me.ExecuteFromHere,
                                  Function() Me.NodoPadre IsNot Nothing AndAlso DirectCast(Me.NodoPadre, ItemsControl).Items.Count > 1) With {
                                .BindVisibility = True,
                                .Icono = Recursos.BitmapImage("/Resources/img/16x16/media_play.png")}
            cmds.Insert(cmds.IndexOf(cmdexe) + 1, cmd)
            Me.Comandos = cmds
        End Sub

        Private Sub AddLastLogsCommand()
            Dim cmds = Me.Comandos.ToList
            ' Skips adding the command when the workflow's own commands already include one with
            ' the "LastLogs" id, so there are no duplicates.
            If Wpf.ExtensionesDeComando.FindCommandById(Me.Comandos, "LastLogs") IsNot Nothing Then Exit Sub
            Dim cmdexe = Wpf.ExtensionesDeComando.FindCommandById(Me.Comandos, "EXECUTE")
            Dim cmd = New Comando(ValmeZo.Language.Literals.ShowLoadsHistory, Sub() Project.ExecuteLastLogsQuery(Workflow.ShortDescription)) With {
                                .Id = "LastLogs",
                                .Icono = Recursos.BitmapImage("/Resources/img/16x16/document_chart.png")}
            cmds.Insert(cmds.IndexOf(cmdexe) + 1, cmd)
            Me.Comandos = cmds
        End Sub

        ''' <summary>
        ''' Walks the parent's items in display order and collects this node and every NodeWorkflow
        ''' after it. For example, invoked on B among siblings A, B, C, it runs B then C inside a
        ''' new CallAction workflow.
        ''' </summary>
        Private Sub ExecuteFromHere()
            Dim wfs As New List(Of Workflow)
            Dim started As Boolean
            For Each nd As Nodo In DirectCast(NodoPadre, ItemsControl).Items
                If nd Is Me Then started = True
                If started Then If TypeOf nd Is NodeWorkflow Then wfs.Add(nd.Cast(Of NodeWorkflow).Workflow)
            Next
            Project.ExecuteInteractive(New ExecuteWorkflowAction(New Workflow(WorkflowType.CallAction) With {.WorkflowItems = wfs}))
        End Sub

    End Class

    Public Class NodeBulkJobFile
        Inherits NodoArchivo
        Friend ReadOnly Action As BulkAction
        Private ReadOnly PropertiesCommand As New Comando(ValmeZo.Language.Literals.Properties, AddressOf ShowProperties)

        Public Sub New(file As IO.FileInfo, action As BulkAction, p As Proyecto)
            MyBase.New(p, file)
            Me.Action = action
            AutoLeerHijos = True
            ' Properties goes first, then a Nothing entry, then the inherited file commands.
            Comandos = {PropertiesCommand, Nothing}.Concat(Comandos)
            ' Children are the bulk action's table models, shown as NodeTableModelEtl nodes.
            ObtenedorHijos = Function() action.Tables
            ConstructorNodos = Function(t) New NodeTableModelEtl(DirectCast(t, ITableModel), Project)
            ComandoDobleClick = PropertiesCommand
        End Sub

        Private Sub ShowProperties()
            ' The node rereads its children only when the panel returns True.
            If PanelDataModelDiagram.Show(Action, Me.FileInfo, Project) Then Actualizar()
        End Sub
    End Class

End Namespace
