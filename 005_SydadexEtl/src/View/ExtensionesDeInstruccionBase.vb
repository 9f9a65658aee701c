' Builds the command lists for SQL catalog instructions and holds the table helpers those commands
' call. Comandos always starts with a go-to-definition command and appends a set chosen by type:
' tables and views get shared query commands plus their own, while procedures and functions get
' separate sets. Nothing entries are placed between groups within the lists. Helpers that read
' table metadata first pass the project's active-environment check, and they report read failures
' to the user in a message box instead of letting the exception escape.
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
Imports DorsaVel
Imports System.Windows

Namespace View

Public Module ExtensionesDeInstruccionBase
    <Runtime.CompilerServices.Extension()>
    Function Comandos(instruccion As InstruccionBase, desde As FrameworkElement) As IEnumerable(Of Comando)
        ' The lambda captures desde and instruccion, so the editor is opened for this instruction
        ' from the originating element only when the command runs.
        Dim l As IEnumerable(Of Comando) = {New Comando(Literals.GoToDefinition, Sub() ExtensionesDeTabla.AbrirEnEditor(desde, instruccion)) With {.Id = "OpenInEditor"}}
        Dim m = instruccion.ComandosEspecificosPorTipo(desde)
        ' m is Nothing for any instruction that is not a table, view, procedure or function, and
        ' the result then holds only the go-to-definition command.
        If m IsNot Nothing Then
            l = l.Concat(m)
        End If
        Return l
    End Function


    <Runtime.CompilerServices.Extension()>
    Private Function ComandosEspecificosPorTipo(instruccion As InstruccionBase, desde As FrameworkElement) As IEnumerable(Of Wpf.Comando)
        If TypeOf instruccion Is TableInstructionBase Then
            Return DirectCast(instruccion, TableInstructionBase).TableBaseCommands(desde)
        ElseIf TypeOf instruccion Is Procedimiento Then
            Return DirectCast(instruccion, Procedimiento).ComandosProcedimientos(desde)
        ElseIf TypeOf instruccion Is Funcion Then
            Return DirectCast(instruccion, Funcion).ComandosFunciones(desde)
        Else
            ' Returning Nothing rather than an empty sequence is why Comandos tests for it before
            ' concatenating.
            Return Nothing
        End If
    End Function

    <Runtime.CompilerServices.Extension()>
    Private Function TableBaseCommands(t As TableInstructionBase, [from] As FrameworkElement) As IEnumerable(Of Comando)
        Dim l As IEnumerable(Of Comando)

        ' Each query command interpolates t.Name directly into the SQL text and runs it through
        ' the project's ExecuteQuery when invoked.
        Dim l2 As IEnumerable(Of Comando) = {
            New Comando(Literals.UsesInCatalogs, Sub() PanelTableReferencesInCatalogs.Show(t)),
            Nothing,
            New Comando("SELECT TOP 1000", Sub() t.Project.ExecuteQuery($"SELECT TOP 1000 * FROM {t.Name}")),
            New Comando("SELECT", Sub() t.Project.ExecuteQuery($"SELECT * FROM {t.Name}")),
            New Comando("SELECT count(*)", Sub() t.Project.ExecuteQuery($"SELECT count(*) FROM {t.Name}")),
            Nothing
            }

        ' Any TableInstructionBase that is not a Tabla is cast to Vista, so DirectCast throws for
        ' any other subtype.
        If TypeOf t Is Tabla Then
            l = DirectCast(t, Tabla).ComandosTablas([from])
        Else
            l = DirectCast(t, Vista).ComandosVistas([from])
        End If

        Return l2.Concat(l)
    End Function

    <Runtime.CompilerServices.Extension()>
    Private Function ComandosTablas(tabla As Tabla, desde As FrameworkElement) As IEnumerable(Of Comando)

        ' Starts empty so that the fixed table commands and the optional procedure commands can be
        ' chained onto one sequence.
        Dim l As IEnumerable(Of Comando) = {}

        l = l.Concat(New Comando() {
             New Comando("DELETE TABLE", Sub() tabla.Project.ExecuteNonQuery(tabla.MainIdentifier.DeleteTableSql)),
             New Comando("TRUNCATE TABLE", Sub() tabla.Project.ExecuteNonQuery(tabla.MainIdentifier.TruncateTableSql)),
             New Comando("DROP TABLE", Sub() tabla.DropTabla),
             New Comando("DROP COLUMN", Sub() tabla.DropColumn),
             New Comando("DROP CONSTRAINT", Sub() tabla.DropConstraint),
             New Comando("DROP INDEX", Sub() tabla.DropIndex),
             New Comando(Literals.ExecuteLoad, Sub() tabla.Project.ExecuteInteractive(New ExecuteProcedureAction(tabla.MainIdentifier.DefaultLoadProcedureName))).SetAsExecuteCommand()
         })

        ' Every procedure in the project is tested with UsaLaTabla. Each match becomes a command
        ' named after the procedure whose child list is that procedure's own Comandos, with its
        ' icon, so that list is built when the table's list is built.
        Dim procs = (From proc In tabla.Project.AllProcedures()
                     Where proc.UsaLaTabla(tabla)).ToList

        ' The Nothing entry is added only when at least one procedure matches, so a table no
        ' procedure uses gets no trailing entry.
        If procs.Count > 0 Then
            l = l.Concat(New Comando() {
                  Nothing})

            For Each proc In procs

                l = l.Concat(
           {New Comando(proc.Name, proc.Comandos(desde)) With {
                .Icono = proc.Icon.ToImageSource}})

            Next

        End If

        Return l
    End Function

    <Runtime.CompilerServices.Extension()>
    Private Function ComandosVistas(vista As Vista, desde As FrameworkElement) As IEnumerable(Of Comando)
        Return {
            New Comando("DROP VIEW", Sub() vista.Project.ExecuteNonQuery(String.Format(Literals.DropViewParameter, vista.Name)))
        }
    End Function

    <Runtime.CompilerServices.Extension()>
    Private Function ComandosProcedimientos(procedimiento As Procedimiento, desde As FrameworkElement) As IEnumerable(Of Comando)
        ' DeployFlow can run only when the procedure is a workflow; EXECUTE is always present.
        Dim l As IEnumerable(Of Comando) = {
            New Comando(Literals.DeployFlow, Sub() procedimiento.DeployProcedure(), Function() procedimiento.EsWorkflow) With {
                .BindVisibility = True
                },
            New Comando("EXECUTE", Sub() procedimiento.ExecuteProcedure()).SetAsExecuteCommand()
            }
        ' Only the main procedure gets the project-wide deploy command, with a Nothing entry on
        ' each side of it.
        If procedimiento.IsMain Then
            l = l.Concat(
                {Nothing,
                New Comando(Literals.DeployProject, Sub() procedimiento.Project.Deploy),
                Nothing
                })
        End If
        ' The DROP and diagram commands are appended for every procedure, after the optional
        ' deploy group.
        l = l.Concat(
            {New Comando("DROP PROCEDURE", Sub() procedimiento.Project.ExecuteNonQuery($"DROP PROCEDURE {procedimiento.Name}"))}
            )
        l = l.Concat(
            {New Comando(Literals.ShowDiagram, Sub() Wpf.Paneles.VentanaBase.MostrarVentana(New PanelDiagram(procedimiento)))}
            )

        Return l
    End Function

    <Runtime.CompilerServices.Extension()>
    Private Function ComandosFunciones(funcion As Funcion, desde As FrameworkElement) As IEnumerable(Of Comando)
        ' The leading Nothing entry separates DROP FUNCTION from the go-to-definition command that
        ' Comandos puts first.
        Return {
            Nothing,
            New Comando("DROP FUNCTION", Sub() funcion.Project.ExecuteNonQuery($"DROP FUNCTION {funcion.Name}"))
        }
    End Function

    <Runtime.CompilerServices.Extension()>
    Function TryGetColumns(t As TableInstructionBase) As IEnumerable(Of ColumnInfo)
        ' Goes through TryGetTableInfo, so the environment check and the error message box apply
        ' here as well.
        Return t.TryGetTableInfo.TryGetColumns
    End Function

    <Runtime.CompilerServices.Extension()>
    Function TryGetTableInfo(t As TableInstructionBase) As TableInfo
        ' With no project the null-conditional gives Nothing, which If treats as False, so the
        ' method returns Nothing without touching the datasource.
        If t.Project?.CheckAndNotifyActiveEnvironment Then
            Dim datasource = t.Project.Datasource
            Try
                Return datasource.GetTableInfo(t.MainIdentifier)
            Catch ex As Exception
                ' After the message box, control falls through to Return Nothing.
                UserInteraction.Box(String.Format(Literals.ItWasNotPossibleToObtainTheTableInformationOfParameter, t.MainIdentifier.FullName), ex)
            End Try
        End If
        Return Nothing
    End Function

    <Runtime.CompilerServices.Extension()>
    Private Sub DropTabla(tabla As Tabla)
        ' The datasource is Nothing when the project is missing, but MainIdentifier is read
        ' without any null check.
        Dim datasource = CType(tabla, InstruccionBase)?.Project?.Datasource
        Dim identifier = CType(tabla, InstruccionBase).MainIdentifier

        tabla.ExecuteInteractive(
                New DropTableAction(identifier, datasource))

    End Sub

    <Runtime.CompilerServices.Extension()>
    Private Sub DropColumn(tabla As Tabla)
        ' Passes on whatever TryGetTableInfo returned, including Nothing when the environment
        ' check or the read failed.
        tabla.TryGetTableInfo.DropColumns(tabla.Project)
    End Sub


    <Runtime.CompilerServices.Extension()>
    Private Sub DropConstraint(instruccion As Tabla)
        If instruccion?.Project?.CheckAndNotifyActiveEnvironment Then
            Dim datasource = instruccion.Project.Datasource
            Dim constraints As IEnumerable(Of TableConstraint) = Nothing
            Try
                ' Constraints are read through NameToIdentifier, while the delete call below
                ' targets MainIdentifier.
                constraints =
                            datasource.GetTableInfo(instruccion.NameToIdentifier).
                                GetConstraints
            Catch ex As Exception
                UserInteraction.Box(String.Format(Literals.ItWasNotPossibleToObtainTheKeyListOfTableParameter,
                       instruccion.NameInvariant), ex)
            End Try
            ' Reached even after a failed read, in which case constraints is still Nothing.
            instruccion.Project.DeleteTableConstraints(instruccion.MainIdentifier,
                                                           constraints, False)
        End If

    End Sub


    <Runtime.CompilerServices.Extension()>
    Private Sub DropIndex(instruccion As Tabla)
        If instruccion?.Project?.CheckAndNotifyActiveEnvironment Then
            Dim datasource = instruccion.Project.Datasource
            Dim indexes As IEnumerable(Of TableIndex) = Nothing
            Try
                indexes =
                            datasource.GetTableInfo(instruccion.NameToIdentifier).
                                GetIndexes
            Catch ex As Exception
                UserInteraction.Box(String.Format(Literals.ItWasNotPossibleToObtainTheKeyListOfTableParameter,
                       instruccion.NameInvariant), ex)
            End Try
            ' As with constraints, this also runs with indexes left Nothing when the read failed.
            instruccion.Project.DeleteTableIndexes(instruccion.MainIdentifier,
                                                           indexes, False)
        End If
    End Sub

    <Runtime.CompilerServices.Extension()>
    Private Function NameToIdentifier(instruccion As InstruccionBase) As Sql.IIdentifier
        ' Only the last two parts are kept. For example, parts db, dbo and T give "[dbo].[T]", and
        ' a single part T gives "[].[T]" because Nothing interpolates as empty.
        Dim parts = instruccion.NameInvariant.DividePorPuntosConsiderandoCorchetes
        Dim tabla = parts.Last
        Dim base = If(parts.Count > 1, parts.ElementAt(parts.Count - 2), Nothing)
        Return $"[{base}].[{tabla}]".ToIdentifier
    End Function

    <Runtime.CompilerServices.Extension()>
    Sub ExecuteInteractive(instruction As InstruccionBase, action As EngineAction)
        ' A Nothing instruction is ignored without notice, but its Project is used without a
        ' check.
        If instruction IsNot Nothing Then instruction.Project.ExecuteInteractive(action)
    End Sub

End Module

End Namespace
