' Folder node that lists a project's procedures in the layout stored in the project's
' ProceduresViewMode. The layouts are one node per distinct file, every procedure sorted by name,
' or only the main procedures sorted by name. Choosing a layout from the Show menu saves it on the
' project, swaps the child source and node builder, then refreshes the node.
Imports DorsaVel
Imports ValmeZo.Language, ValmeZo

Namespace View
''' <summary>
''' Renombrado para ahorrar espacio
''' </summary>
Public Class NodoProcedimientosPrincipales : Inherits Wpf.NodoCarpeta

    Private ReadOnly Project As Proyecto

    Sub New(p As Proyecto)
        Project = p
        Texto = Literals.Procedures
        Comandos = {
            ActualizarCommand,
            ChangeViewModeCommand
        }
        ChangeChildrenMode(p.ProceduresViewMode)
        AutoExpandir = True
    End Sub

    ''' <summary>
    ''' The builder and the getter are set together because the builder's parameter type must match
    ''' the items the getter yields. A mode not listed here throws.
    ''' </summary>
    Private Sub ChangeChildrenMode(view As ProceduresViewMode)
        Select Case view
            Case ProceduresViewMode.FileList
                ConstructorNodos = Function(file As SydadexFile) New NodoArchivo(Project, file.FileInfo)
                ' Distinct turns several procedures from the same file into a single file node.
                ObtenedorHijos = Function() Project.AllProcedures().Select(Function(x) x.SydadexFile).Distinct()

            Case ProceduresViewMode.ProcedureList
                ConstructorNodos = Function(x As ProcedureStatementInfo) New NodoProcedimiento(x)
                ObtenedorHijos = Function() Project.AllProcedures().OrderBy(Function(v) DirectCast(v, StatementInfo).Name)

            Case ProceduresViewMode.Workflow
                ConstructorNodos = Function(x As ProcedureStatementInfo) New NodoProcedimiento(x)
                ObtenedorHijos = Function() Project.AllMainProcedures().OrderBy(Function(v) DirectCast(v, StatementInfo).Name)

            Case Else
                Throw New NotImplementedException(String.Format(TheVisualizationModeParameterHasNotBeenImplemented, view))
        End Select
    End Sub

    Private Sub ChangeViewMode(mode As ProceduresViewMode)
        ' Choosing the current mode does nothing, so no save or refresh happens.
        If Project.ProceduresViewMode = mode Then Exit Sub
        Project.ProceduresViewMode = mode
        ' The new mode is stored on the project before the children are rebuilt.
        Project.TrySave()
        ChangeChildrenMode(mode)
        Actualizar()
    End Sub

    Private Iterator Function ChangeViewModeSubCommands() As IEnumerable(Of Comando)
        For Each item In EnumItem(Of ProceduresViewMode).GetValues
            ' One subcommand per enum value. The second lambda compares that value with the
            ' project's current mode, and the action switches to it.
            Yield New Comando(item.Display, Function() Project.ProceduresViewMode = item.Value, Sub() ChangeViewMode(item.Value), Function() True)
        Next
    End Function

    Private ReadOnly ChangeViewModeCommand As New Comando(Literals.Show, ChangeViewModeSubCommands)

End Class
End Namespace
