' A dialog that lists the types returned by EngineAction's CreatorClasses, grouped by category,
' and lets the user pick one to create. SelectJobType shows it in a window and returns the chosen
' type, or Nothing when the window is not accepted. Accepting is refused until a type is selected.
' The description and property names shown for the current selection are read from that type on
' demand.
Imports System.Windows
Imports ValmeZo
Imports ValmeZo.Language
Imports Crono.Sql

Namespace Paneles

    Partial Public Class PanelNewJob : Inherits PanelBase

        Public Property SelectedCategory As String
        Public Property SelectedJobType As Type
        Public ReadOnly Property SelectedJobTypeDescription As String
            Get
                Return SelectedJobType?.GetDescription
            End Get
        End Property
        Public ReadOnly Property SelectedJobTypeProperties As IEnumerable(Of String)
            Get
                ' Nothing when no type is selected.
                Return Me.SelectedJobType?.CronoProperties.Select(Function(prop) prop.Name)
            End Get
        End Property

        Public ReadOnly Property JobsCategorized As Dictionary(Of String, IEnumerable(Of Type))
            Get
                If Me._JobsCategorized Is Nothing Then
                    ' Built lazily on first read and then cached; types are grouped by
                    ' GetCategory, ordered by category, and keyed through EmptyStringIfNull.
                    Me._JobsCategorized = GetType(EngineAction).CreatorClasses.Select(Function(c) New With {.c = c, .cat = c.GetCategory()}).
                    GroupBy(Function(a) a.cat, Function(a) a.c, Function(cat, a) New With {.cat = cat, .Group = a}).
                OrderBy(Function(a) a.cat).ToDictionary(Function(g) g.cat.EmptyStringIfNull, Function(g) g.Group)
                End If
                Return Me._JobsCategorized
            End Get
        End Property
        Private _JobsCategorized As Dictionary(Of String, IEnumerable(Of Type))


        Private Sub New()
            MyBase.New(ValmeZo.Language.Literals.NewAction)
            InitializeComponent()
            StartSize = New Size(730, 395)
            AcceptIconVisible = False
            ' Bindings resolve against a Clon wrapping this panel rather than against the panel
            ' directly.
            Me.DataContext = New Clon(Me)
        End Sub

        Private Sub OnTreeViewDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles treeView.MouseDoubleClick
            Me.Aceptar()
        End Sub

        Public Overrides Function GuardarCambios() As Boolean
            If Me.SelectedJobType Is Nothing Then
                UserInteraction.Box(ValmeZo.Language.Literals.SelectTheActionTypeYouWantCreate)
                Return False
            Else
                ' Only the selection matters, so no base save is run.
                Return True
            End If
        End Function

        Public Shared Function SelectJobType() As Type
            Dim panel As New PanelNewJob
            ' The selection is returned only when the window is accepted, so a cancel yields
            ' Nothing even if a type was highlighted.
            If VentanaBase.MostrarVentana(panel) Then
                Return panel.SelectedJobType
            Else
                Return Nothing
            End If
        End Function
    End Class


End Namespace
