' Edits the markdown documentation of an IDocumentable and, for tree items, lets the user move
' through the documentation tree. Assigning Documentable loads its text and keeps a copy, which
' IsDocumentationModified compares against. Changing the tree selection asks to save pending edits
' before loading the next item. Accepting writes the text through GuardarCambios, and
' OpenDocumentation renders the current text to the item's documentation file and opens it.
Imports System.Windows
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel.Controls
Imports DevExpress.Xpf.Docking.VisualElements

Namespace Paneles
Public Class PanelDocumentation : Inherits PanelBase

    Public Sub New(doc As IDocumentable)
        MyBase.New(Common.Language.Literals.Documentation)
        InitializeComponent()

        Documentable = doc
        If TypeOf doc Is IDocumentableTreeItem Then
            ' Only tree items get a documentation root; without one it stays Nothing, and
            ' OpenDocumentation renders the plain markdown alone.
            _DocumentationRoot = DirectCast(doc, IDocumentableTreeItem).DocumentationRootElement
        End If

        StartSize = New Size(900, 600)
        DataContext = New Clon(Me)
        AcceptIconVisible = False
        MostrarBtnCancelar = False
    End Sub

    Public Property Text As String

    Public ReadOnly Property DocumentationRoot As IDocumentableTreeItemContainer
    Public ReadOnly Property IsDocumentationModified As Boolean
        Get
            Return Text <> OriginalText
        End Get
    End Property

    Public Property Documentable As IDocumentable
        Get
            Return _Documentable
        End Get
        Set(value As IDocumentable)
            ' Reassigning the same object is ignored, so its text is not reloaded over the user's
            ' edits.
            If _Documentable IsNot value Then
                _Documentable = value
                If _Documentable Is Nothing Then
                    Text = Nothing
                Else
                    Text = value.ReadDocumentationOrDefault
                    OriginalText = Text
                End If
            End If
        End Set
    End Property

    Private OriginalText As String = Nothing
    Private _Documentable As IDocumentable

    Private ReadOnly _MarkdownHelpCommand As Comando = New Comando(AddressOf MarkdownHelp)
    Public ReadOnly Property MarkdownHelpCommand As Comando
        Get
            Return _MarkdownHelpCommand
        End Get
    End Property

    Private ReadOnly _OpenDocumentationCommand As Comando = New Comando(AddressOf OpenDocumentation)
    Public ReadOnly Property OpenDocumentationCommand As Comando
        Get
            Return _OpenDocumentationCommand
        End Get
    End Property

    Private Sub OpenDocumentation()
        Dim fi = Documentable.DocumentationFile
        Dim xdoc As Xml.Linq.XDocument = Nothing
        If DocumentationRoot IsNot Nothing Then
            ' With a root, every documentation file is generated first, and then the current
            ' item's extended HTML is built from the unsaved Text.
            DocumentationRoot.GenerateAllDocumentationFiles()
            xdoc = DirectCast(Documentable, IDocumentableTreeItem).GenerateExtendedDocumentationHtml(Text)
        Else
            xdoc = Text.NiceMarkdownTransform(Nothing)
        End If
        ' The rendered document is written even when Text has not been saved, and then the file is
        ' started.
        fi.WriteText(xdoc.ToString)
        fi.Start
    End Sub

    Private Sub MarkdownHelp()
        ' The Wikipedia subdomain comes from the UI culture, so a Spanish culture opens
        ' es.wikipedia.org.
        Call New Uri($"https://{Common.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName}.wikipedia.org/wiki/Markdown").Start()
    End Sub

    Public Overrides Function GuardarCambios() As Boolean
        ' Returning True reports the save as done, with nothing checked first.
        Documentable.WriteDocumentation(Text)
        Return True
    End Function

    Public Shared Function Show(doc As IDocumentable) As Boolean
        Return VentanaBase.MostrarVentana(New PanelDocumentation(doc))
    End Function

    Private Sub TreeViewExtendido_SelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object))
        If Documentable IsNot Nothing AndAlso TreeView.SelectedValue IsNot Documentable Then
            ' Yes saves and moves on, No drops the edits, and Cancel puts the selection back on
            ' the current item and stops before it is replaced.
            If IsDocumentationModified Then
                Dim answer = Common.UserInteraction.PreguntaCancelable(String.Format(Common.Language.Literals.AskWantSaveChangesToTheDocumentationOfParameterBetweenQuotes, Documentable.Name))
                If answer = QuestionResult.Yes Then
                    Documentable.WriteDocumentation(Text)
                ElseIf answer = QuestionResult.Cancel Then
                    TreeView.BindableSelectedValue = Documentable
                    e.Handled = True
                    Exit Sub
                End If
            End If
        End If

        ' The newly selected tree value becomes the documented item, which loads its text and
        ' resets the saved copy through the setter.
        Documentable = TreeView.SelectedValue
        Me.NotifySomePropertiesMightHaveChanged
    End Sub
End Class
End Namespace
