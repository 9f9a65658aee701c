' Extension methods give a Workflow its behaviour in the interface of a project: its commands, its
' icon, the statement it stands for and the SQL that reads its latest logs. Each method checks the
' workflow type and picks the first branch that matches. GetInstruction looks up the statement
' that Commands prefers.
Imports ValmeZo
Imports ValmeZo.Language
Imports ValmeZo.Models
Imports Sydadex.Etl.View
Imports Sydadex.Sql
Imports DorsaVel

Public Module ExtensionesDeWorkflow

    <Runtime.CompilerServices.Extension>
    Public Function Commands(ByVal wf As Workflow, ByVal file As IO.FileInfo, ByVal p As Proyecto, ByVal from As System.Windows.FrameworkElement) As IEnumerable(Of Wpf.Comando)
        ' Chooses commands by precedence. A workflow whose table or procedure matches a project
        ' statement takes that statement's commands. An ExecuteFile workflow takes its file's
        ' commands. Any other workflow gets three generic ones.
        Dim si = wf.GetInstruction(p)
        If si IsNot Nothing Then Return si.Comandos
        ' If the element has no main window, Nothing is passed in place of the code view.
        If wf.WorkflowType = WorkflowType.ExecuteFile Then Return wf.File.Commands(from.MainWindow()?.CodeView, p)


        ' Only the Execute entry is marked as the execute command; the other two are plain
        ' entries.
        Return {
                New Comando(Literals.GoToDefinition, Sub() [from].AbrirEnEditor(file), Nothing) With {.Id = "OpenInEditor"} _
                , New Comando(Literals.Execute, Sub() p.ExecuteInteractive(New ExecuteWorkflowAction(wf)), Nothing).SetAsExecuteCommand _
                , New Comando(Literals.DeployFlow, Sub() p.ExecuteInteractive(New DeployProceduresAction(p, wf)), Nothing)
                }
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function Icon(ByVal wf As Workflow, ByVal p As Proyecto) As System.Windows.Media.ImageSource
        ' Each workflow type has its own icon, and unlisted types return Nothing.
        If wf.WorkflowType = WorkflowType.Source Then Return Recursos.BitmapImage("/Resources/img/16x16/elements1.png")
        If wf.WorkflowType = WorkflowType.ExecuteFile Then Return wf.File.Icono
        If wf.WorkflowType = WorkflowType.Release Then Return Recursos.BitmapImage("/Resources/img/16x16/elements2.png")
        If wf.WorkflowType = WorkflowType.Paquete Then Return Recursos.BitmapImage("/Resources/img/16x16/package.png")
        If wf.WorkflowType = WorkflowType.Trabajo Then Return Recursos.BitmapImage("/Resources/img/16x16/worker.png")
        ' A view statement gets the database-view image. A table, or a name the lookup does not
        ' find, gets the table image, because TypeOf on Nothing is False.
        If wf.WorkflowType = WorkflowType.ExecuteTable Then Return If(TypeOf p.BuscarTablaOVista(wf.Table.FullName) Is ViewStatementInfo, Recursos.BitmapImage("/Resources/img/16x16/icon_databaseview.gif"), Recursos.BitmapImage("/Resources/img/16x16/table_sql.png"))
        If wf.WorkflowType = WorkflowType.Serie Then Return Recursos.BitmapImage("/Resources/img/16x16/branch.png")
        Return Nothing
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function GetInstruction(ByVal wf As Workflow, ByVal p As Proyecto) As StatementInfo
        ' FirstNotNull picks the table's full name when there is a table, and otherwise the
        ' procedure's full name.
        Return p.Buscar({wf.Table?.FullName, wf.Procedure?.FullName}.FirstNotNull)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function LastLogsSql(ByVal wf As Workflow) As String
        If wf.WorkflowType = WorkflowType.ExecuteTable Then Return wf.Table.LastLogsSql
        If wf.WorkflowType = WorkflowType.Paquete Then Return wf.ProcedureName.EncorchetaSiToca.LastLogsSql
        If wf.WorkflowType = WorkflowType.ExecuteFile Then Return Nothing
        ' Other types build the text from the workflow name; a workflow named Load gives "WORKFLOW
        ' Load".
        Return $"WORKFLOW {wf.Name}".NoTranslate.LastLogsSql
    End Function

End Module
