' Builds the jobs folder node, which lists the project's job files and creates new ones. Each file
' goes through NodeGenerator, which deserializes it and picks a node type by what the file holds:
' workflows, an export job, a bulk job, or anything else. The creation commands ask for a target
' file in the jobs directory and, for the two job kinds, open an editing panel. They write the
' file only after that panel is confirmed, then add the matching node directly rather than
' reloading the folder.
Imports DorsaVel
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel.Paneles

Namespace View
    Public Class NodeJobs
        Inherits NodoCarpeta

        Private ReadOnly Project As Proyecto
        ''' <summary>
        ''' A parent command that is always enabled and holds the four creation choices; the last
        ''' one hands off to the main view model.
        ''' </summary>
        Private ReadOnly NewJobCommand As New Comando(ValmeZo.Language.Literals._New, Function() True, {
                                        New Comando(ValmeZo.Language.Literals.NewExportJob, AddressOf NewExportJob),
                                        New Comando(ValmeZo.Language.Literals.NewImportationJobBulkBetweenParentheses, AddressOf NewImportationJob),
                                        New Comando(ValmeZo.Language.Literals.NewMarkdownMail, AddressOf NewMarkdownMail),
                                        New Comando($"{ValmeZo.Language.Literals.NewJob}...", Sub() Me.MainViewModel.NewJobFile())})
        Private ReadOnly OpenLocationCommand As New Comando(ValmeZo.Language.Literals.OpenLocation, Sub() Project.JobsDirectory.OpenInExplorer)
        Public Sub New(p As Proyecto)
            Project = p
            Me.Texto = ValmeZo.Language.Literals.Jobs
            Me.ConstructorNodos = AddressOf NodeGenerator
            ' Children come from the project's job files, each mapped through NodeGenerator.
            Me.ObtenedorHijos = Function() p.JobFiles

            Me.Comandos = {
                NewJobCommand,
                OpenLocationCommand,
                ActualizarCommand}
        End Sub

        Private Sub NewExportJob()
            Dim fn = New SaveFileDialogOptions With {
                    .Extensions = {FileExtensions.Job},
                    .InitialDirectory = Project.JobsDirectory,
                    .Title = ValmeZo.Language.Literals.NewJob
                }.SelectFile
            ' Cancelling the dialog leaves nothing written; cancelling the panel below also exits
            ' before any write.
            If fn Is Nothing Then Exit Sub
            Dim eajob As New ExportJobAction With {.Name = fn.NameWithoutExtension}
            If Not PanelExportJob.Show(eajob) Then Exit Sub
            fn.WriteText(eajob.SydadexSerialize(Of ExportJobAction))
            Me.AddNodo(New NodeExportJobFile(fn, eajob, Project))
        End Sub

        Private Sub NewImportationJob()
            Dim fn = New SaveFileDialogOptions With {
                    .Extensions = {FileExtensions.Job},
                    .InitialDirectory = Project.JobsDirectory,
                    .Title = ValmeZo.Language.Literals.NewJob
                }.SelectFile
            If fn Is Nothing Then Exit Sub
            ' The job is named after the chosen file without its extension.
            Dim baction As New BulkAction With {.Name = fn.NameWithoutExtension}
            If Not PanelDataModelDiagram.Show(baction, fn, Me.Project) Then Exit Sub
            fn.WriteText(baction.SydadexSerialize)
            Me.AddNodo(New NodeBulkJobFile(fn, baction, Project))
        End Sub

        Private Sub NewMarkdownMail()
            Dim fn = New SaveFileDialogOptions With {
                    .Extensions = {FileExtensions.md},
                    .InitialDirectory = Project.JobsDirectory,
                    .Title = ValmeZo.Language.Literals.NewMarkdownMail
                }.SelectFile
            If fn Is Nothing Then Exit Sub
            ' Writes a front-matter block between "---" lines with Subject, From and To headers,
            ' then a greeting and sample body, which the user edits in the editor opened below.
            Dim sb As New Text.StringBuilder
            sb.AppendLine("---")
            sb.AppendLine($"Subject: {ValmeZo.Language.Literals.SubjectColon.TrimEnd(":"c)}")
            sb.AppendLine($"From: ""{ValmeZo.Language.Literals.YourName}"" your@mail.com".NoTranslate)
            sb.AppendLine($"To: mail@address.com".NoTranslate)
            sb.AppendLine("---")
            sb.AppendLine()
            sb.AppendLine($"{ValmeZo.Language.Literals.Hello},")
            sb.AppendLine()
            sb.AppendLine($"{ValmeZo.Language.Literals.ThisIsASampleTextYouCanAddTablesToTheMailContentUsingTheButtonTablesBetweenQuotes}")
            fn.WriteText(sb.ToString)
            ' A mail is not a job action, so it gets a plain file node.
            Me.AddNodo(New NodoArchivo(Project, fn))
            Me.AbrirEnEditor(fn)
        End Sub

        Private Function NodeGenerator(file As IO.FileInfo) As Nodo
            ' A file that does not deserialize to an EngineAction fails the TypeOf test and falls
            ' through to a plain file node.
            Dim action = file.TrySydadexDeserialize(Of EngineAction)
            If TypeOf action Is EngineAction Then
                Dim flows = action.TryGetWorkflows?.ToList
                ' Workflows are checked first, so any action that yields a workflow list becomes a
                ' NodeWorkflowFile before the export and bulk cases are tried.
                If flows IsNot Nothing Then
                    ' JobAction instances supply their own Name, which the file node uses for
                    ' history and Gantt queries; other actions use the file name without
                    ' extension.
                    Dim actionName = If(TypeOf action Is JobAction, action.Cast(Of JobAction).Name, file.NameWithoutExtension)
                    Return New NodeWorkflowFile(file, flows, actionName, Project)
                ElseIf TypeOf action Is ExportJobAction Then
                    Return New NodeExportJobFile(file, DirectCast(action, ExportJobAction), Project)
                ElseIf TypeOf action Is BulkAction Then
                    Return New NodeBulkJobFile(file, DirectCast(action, BulkAction), Project)
                End If
            End If

            Return New NodoArchivo(Project, file)
        End Function

    End Class
End Namespace
