' Builds the commands offered for a file in the project view and implements the actions they run.
' Commands yields open, copy and locate entries for every file, then adds job, markdown-mail and
' data-model entries depending on the file's extension or kind. Job entries come from Jobcommands,
' which adds interactive execution and, on a 64-bit OS with a located crono executable,
' command-line runs. The actions either go through the project's ExecuteInteractive or open a
' panel. Most commands pair an action with a can-execute lambda that rechecks the file or its
' folder.
Imports ValmeZo.Language
Imports ValmeZo
Imports Crono.Sql
Imports Sydadex.Etl.View
Imports ValmeZo.Logging
Imports DorsaVel
Imports System.IO


Friend Module ExtensionesDeFileInfo
    <System.Runtime.CompilerServices.Extension()>
    Public Sub ShowDataModelDiagram(ByVal fs As FileInfo, ByVal project As Proyecto)
        ' The diagram is shown only when deserialization yields a model; otherwise the call does
        ' nothing.
        Dim model As Common.IDataModel = fs.TryCronoDeserialize(Of Common.IDataModel)
        If model IsNot Nothing Then
            PanelDataModelDiagram.Show(model, project)
        End If
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Private Sub OpenJobExecutionPanel(ByVal file As System.IO.FileInfo, ByVal proyecto As Proyecto)
        ' Replacements take the active environment's variables; with no active environment the
        ' null-conditional sets Replacements to Nothing.
        Dim origen As New ExecuteTelviZoCodeAction(file, Nothing) With {.Replacements = proyecto.EntornoActivo?.Variables}
        proyecto.ExecuteInteractive(origen)
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub OpenSendMailJob(ByVal md As System.IO.FileInfo, ByVal proyecto As Proyecto)
        ' A non-markdown file raises NotExpectedException instead of being silently ignored.
        If md.IsMarkdown Then
            Dim Origen As New SendMarkdownMailAction(md)
            proyecto.ExecuteInteractive(Origen)
        Else
            Throw New NotExpectedException(ItIsNotAMarkdownMail)
        End If
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Function IsTempFilename(ByVal file As FileInfo) As Boolean
        ' True only for .bak files whose remaining name still contains a dot, e.g. "load.job.bak"
        ' leaves "load.job" and returns True, while "load.bak" leaves "load" and returns False; a
        ' null file gives False.
        Return file IsNot Nothing AndAlso file.FileExtension() = FileExtensions.bak AndAlso file.NameWithoutExtension.Contains(".")
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Iterator Function Commands(ByVal File As FileInfo, ByVal codeView As CodeView, ByVal p As Proyecto) As IEnumerable(Of Wpf.Comando)
        ' The open command carries an Id taken from the name of codeView.OpenInEditor, and its
        ' lambda checks ExistsNow each time it is evaluated, so the command follows the file's
        ' current state.
        Yield New Comando(Literals.Open, Sub() codeView.AbrirFichero(File), Function() File IsNot Nothing AndAlso File.ExistsNow) With {.Id = NameOf(codeView.OpenInEditor)}
        If File.FileExtension = Common.FileExtensions.Job Then
            Yield New Comando(Literals.OpenInJobEditor, Sub() codeView.OpenJobEditor(File), Function() File IsNot Nothing AndAlso File.ExistsNow)
        End If
        ' Nothing entries are yielded between groups of commands and reach consumers as items of
        ' the sequence.
        Yield Nothing

        Yield New Comando(Literals.CopyFileFullPath, Sub() File.CopyFullPath(), Function() File IsNot Nothing)
        Yield New Comando(Literals.CopyFileName, Sub() File.CopyFileName(), Function() File IsNot Nothing)
        Yield New Comando(Literals.CopyFolderPath, Sub() File.CopyDirectoryPath(), Function() File IsNot Nothing)
        Yield Nothing
        ' This command depends on the containing directory existing, not on the file itself.
        Yield New Comando(Literals.OpenFileLocation, Sub() File.AbrirUbicacion, Function() File IsNot Nothing AndAlso File.Directory?.ExistsNow)
        Yield New Comando(Literals.OpenInTextEditor, Sub() File.OpenWithTextEditor, Function() File IsNot Nothing AndAlso File.ExistsNow)
        If File.FileExtension = Common.FileExtensions.Job Then
            ' Job files get the entries from Jobcommands appended after the generic ones.
            For Each i In Jobcommands(File, p)
                Yield i
            Next
        End If
        If File.IsMarkdownMail Then
            Yield New Comando(Literals.SendMail, Sub() OpenSendMailJob(File, p), Function() File IsNot Nothing)
        End If
        If File.FileExtension = Common.FileExtensions.DralaZaModel Then
            ' Unlike the other commands, this one passes Nothing as its can-execute lambda.
            Yield New Comando(Literals.ShowDataModel, Sub() ShowDataModelDiagram(File, p), Nothing) With {.Icono = Recursos.BitmapImage("/Resources/img/16x16/branch.png")}
        End If
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Iterator Function Jobcommands(ByVal File As FileInfo, ByVal proyecto As Proyecto) As IEnumerable(Of Comando)
        '--------------------------EJECUCION DE JOBS
        Yield Nothing
        ' The interactive execution command is marked through SetAsExecuteCommand before being
        ' yielded.
        Yield (New Comando(ExecuteThisJob, Sub() OpenJobExecutionPanel(File, proyecto), Function() File IsNot Nothing)).SetAsExecuteCommand

        ' Console entries appear only on a 64-bit OS and when the crono executable is found and
        ' exists; the two child commands pass "run32" or "run" followed by the file's full path in
        ' double quotes.
        If System.Environment.Is64BitOperatingSystem Then
            Dim crono = ValmeZo.Files.FindExecutable("crono")
            If crono.IsNotNullAndExists Then
                Yield New Comando(ExecuteOnCommandLine, {
                    New Comando("Crono Console x86 (32 bits)", Sub() crono.Start($"run32 {File.FullName.EntrecomillaDoble}".NoTranslate, Nothing), Nothing),
                    New Comando("Crono Console x64 (64 bits)", Sub() crono.Start($"run {File.FullName.EntrecomillaDoble}".NoTranslate, Nothing), Nothing)}) _
                    With {.Icono = Recursos.BitmapImage("/Resources/img/16x16/console.png")}
            End If
        End If
    End Function

End Module
