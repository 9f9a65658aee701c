' Backs a Markdown file tab. It exposes the editor's caret position and keeps the editor source's
' Modified flag in step with Modificado. It also offers one custom command that renders the file's
' text to an HTML file and opens it. While a render runs, IsGeneratingHtml makes the command
' report that it cannot execute.
Imports Alternet.Editor.Wpf
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Etl.View
Imports Sydadex.Sql
Imports DorsaVel
Imports System.Drawing
Imports System.IO
Imports System.Threading.Tasks
Imports System.Windows.Input

Namespace View

    Public Class FileMDViewModel
        Inherits FileViewModel

        Public Sub New(ByVal view As FileEditorMD, ByVal f As FileInfo, ByVal app As App)
            MyBase.New(view, f, app)
            ' VB runs field initializers right after MyBase.New, so _ShowHtmlCommand already
            ' exists here.
            CustomCommands = {ShowHtmlCommand}
        End Sub

        Public ReadOnly Property FileEditorMD As FileEditorMD
            Get
                ' DirectCast throws if _TabBase holds anything other than a FileEditorMD.
                Return DirectCast(Me._TabBase, FileEditorMD)
            End Get
        End Property

        Public Property CursorPosition As Point
            Get
                Return DirectCast(Me.FileEditorMD.Editor, TextEditor).Position
            End Get
            Set(value As Point)
                DirectCast(Me.FileEditorMD.Editor, TextEditor).Position = value
            End Set
        End Property

        ''' <summary>
        ''' The can-execute check reads IsGeneratingHtml, so the command is disabled while a render
        ''' runs.
        ''' </summary>
        Private _ShowHtmlCommand As New Comando(Literals.ShowHtml, Async Sub() Await ShowHtml(), Function() Not IsGeneratingHtml)

        Public ReadOnly Property ShowHtmlCommand As Comando
            Get
                Return _ShowHtmlCommand
            End Get
        End Property

        Protected Overrides Sub OnModified()
            MyBase.OnModified()
            ' The flag is written only when it differs, and only after a null check on the editor.
            If Me.FileEditorMD.Editor IsNot Nothing AndAlso
                CType(CType(Me.FileEditorMD.Editor, TextEditor).Source, IEdit).Modified <> Modificado Then
                CType(CType(Me.FileEditorMD.Editor, TextEditor).Source, IEdit).Modified = Modificado
            End If
        End Sub

        Private IsGeneratingHtml As Boolean

        Public Async Function ShowHtml() As Task

            Try
                IsGeneratingHtml = True
                _ShowHtmlCommand.RaiseCanExecuteChanged()
                System.Windows.Input.Mouse.OverrideCursor = Cursors.AppStarting

                Dim htmlFile = TempDirectory.CombineDirectory(Project.Carpeta.Name).Combine(Nombre, FileExtensions.Html)
                ' The YAML header is stripped before the active environment's variables are
                ' applied; with no active environment, Nothing is passed as the variables.
                Dim transformAction As New NiceMarkdownTransformAction(Texto.RemoveYamlHeader().ApplyReplacements(Project.EntornoActivo?.Variables), htmlFile)
                Dim context = Me.Project.CreateEngineContext()
                context.MarkdownOptions = New MarkdownOptions
                context.MarkdownOptions.IsMail = True
                context.MarkdownOptions.AddDevExpressReferences()

                ' The transform runs on the thread pool, and the HTML file is started only once it
                ' completes.
                Await Task.Run(Sub() transformAction.Execute(context))
                htmlFile.Start()
            Catch ex As Exception
                System.Windows.Input.Mouse.OverrideCursor = Nothing
                UserInteraction.Box(ex)
            Finally
                ' Finally resets the cursor and re-enables the command whether the render
                ' succeeded or failed.
                Mouse.OverrideCursor = Nothing
                IsGeneratingHtml = False
                _ShowHtmlCommand.RaiseCanExecuteChanged()
            End Try

        End Function

    End Class

End Namespace
