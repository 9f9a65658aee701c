' Builds the tree nodes that show catalog and report definitions. The two folder classes hand
' their parent `Nodo` machinery two delegates. `ObtenedorHijos` yields the child items that pass
' `ControlRegisteredServerItems.ShowFileDefinition`. `ConstructorNodos` turns each yielded item
' into either another folder node (when `IsDirectory`) or a leaf node, so nesting follows the
' definition hierarchy. Leaves derive from `NodoServerItemBase`, which keeps the
' `ServerFileDefinition` and builds the display text. Report leaves carry Open and Delete commands
' that forward to the shared `ControlRegisteredServerItems`.
Imports ValmeZo
Imports Crono.Sql

Namespace Controls
    Public Class NodosCatalogDefinitions
        Inherits NodoCarpeta
        ''' <summary>
        ''' Shared with every nested node. It decides which items are visible and receives
        ''' open/delete requests.
        ''' </summary>
        Private ControlRegisteredServerItems As ControlRegisteredServerItems
        Private ReadOnly Catalogs As CatalogDefinition

        ''' <summary>
        ''' Copies the constructor arguments into the nested folder and leaf nodes, so the whole
        ''' subtree uses the same filter control and read-only-mark setting.
        ''' </summary>
        Sub New(cisr As ControlRegisteredServerItems, catalogs As CatalogDefinition, showReadOnlyMark As Boolean)
            MyBase.New
            Texto = catalogs.NameWithoutOrderString
            Me.MostrarComoPadre = False
            Me.AutoLeerHijos = True
            Me.AutoExpandir = True
            Me.ControlRegisteredServerItems = cisr
            Me.Catalogs = catalogs
            ' Child items are typed as `CatalogDefinition`. A directory becomes a nested folder
            ' node, and any other item becomes a `NodoCatalogDefinition`.
            Me.ConstructorNodos = Function(rep As CatalogDefinition) If(rep.IsDirectory, DirectCast(New NodosCatalogDefinitions(cisr, rep, showReadOnlyMark), Nodo), New NodoCatalogDefinition(cisr, rep, showReadOnlyMark))
            Me.ObtenedorHijos = Function(s) CronoServerItems()
        End Sub

        Protected Iterator Function CronoServerItems() As IEnumerable(Of Object)
            ' `Items` goes through `EmptyIfNull` before iteration, so a definition without an item
            ' list produces no children.
            For Each item In EmptyIfNull(Catalogs.Items)
                If item.IsDirectory Then
                    ' A directory is yielded only when the `AllCatalogs` entries that pass
                    ' `ShowFileDefinition` satisfy `IsNotNullOrEmpty`. The directory's own
                    ' visibility is not tested.
                    If (Aggregate child In item.AllCatalogs() Where ControlRegisteredServerItems.ShowFileDefinition(child) Into IsNotNullOrEmpty) Then
                        Yield item
                    End If
                Else
                    If (ControlRegisteredServerItems.ShowFileDefinition(item)) Then
                        Yield item
                    End If
                End If
            Next
        End Function

    End Class

    Public Class NodoCatalogDefinition
        Inherits NodoServerItemBase


        Public ReadOnly Property CatalogDefinition As CatalogDefinition
            Get
                ' The cast holds because the constructor only accepts a `CatalogDefinition` as the
                ' server item.
                Return DirectCast(Me.ServerItem, CatalogDefinition)
            End Get
        End Property


        Sub New(cisr As ControlRegisteredServerItems, cat As CatalogDefinition, showReadOnlyMark As Boolean)
            MyBase.New(cat, showReadOnlyMark)
            Me.Icono = Recursos.BitmapImage("/Resources/img/16x16/book_open.png")
        End Sub

    End Class

    Public Class NodosQueryReportDefinitions
        Inherits NodoCarpeta

        Private ControlRegisteredServerItems As ControlRegisteredServerItems
        Private _ReportDefinition As ReportDefinition

        Public ReadOnly Property ReportDefinition As ReportDefinition
            Get
                Return _ReportDefinition
            End Get
        End Property

        ''' <summary>
        ''' Unlike the catalog folder, this folder takes no read-only flag. Its leaves read
        ''' `ShowReadOnlyMark` from the control instead.
        ''' </summary>
        Sub New(cisr As ControlRegisteredServerItems, reports As ReportDefinition)
            MyBase.New
            Texto = reports.NameWithoutOrderString
            Me.MostrarComoPadre = False
            Me.ControlRegisteredServerItems = cisr
            Me._ReportDefinition = reports
            Me.ConstructorNodos = Function(rep As ReportDefinition) If(rep.IsDirectory, DirectCast(New NodosQueryReportDefinitions(cisr, rep), Nodo), New NodoQueryReportDefinition(cisr, rep))
            Me.ObtenedorHijos = Function(s) CronoServerItems()
        End Sub

        Protected Iterator Function CronoServerItems() As IEnumerable(Of Object)
            For Each item In EmptyIfNull(Me.ReportDefinition.Items)
                If item.IsDirectory Then
                    ' Same rule as for catalogs, but over `AllReports`: a report directory appears
                    ' only if some report beneath it passes `ShowFileDefinition`.
                    If (Aggregate child In item.AllReports() Where ControlRegisteredServerItems.ShowFileDefinition(child) Into IsNotNullOrEmpty) Then
                        Yield item
                    End If
                Else
                    If ControlRegisteredServerItems.ShowFileDefinition(item) Then
                        Yield item
                    End If
                End If
            Next
        End Function

    End Class

    Public Class NodoQueryReportDefinition
        Inherits NodoServerItemBase
        Public ReadOnly Property ReportDefinition As ReportDefinition
            Get
                Return DirectCast(Me.ServerItem, ReportDefinition)
            End Get
        End Property

        Private ReadOnly ControlItemsServidorRegistrado As ControlRegisteredServerItems

        Sub New(cisr As ControlRegisteredServerItems, rep As ReportDefinition)
            MyBase.New(rep, cisr.ShowReadOnlyMark)
            ControlItemsServidorRegistrado = cisr
            Icono = Recursos.BitmapImage("/Resources/img/16x16/document_chart.png")
            ' The command fields are initialized before this constructor body runs, because VB
            ' runs field initializers right after the base constructor call. So both commands
            ' already exist when `Comandos` is built.
            Comandos = {AbrirCommand, DeleteCommand}
        End Sub

        Private ReadOnly AbrirCommand As New Comando(
            ValmeZo.Language.Literals.Open,
            Sub() Me.Abrir,
            Nothing)

        ''' <summary>
        ''' Its can-execute check reads `ReportDefinition.AllowDelete` each time it is evaluated.
        ''' </summary>
        Private ReadOnly DeleteCommand As New Comando(
            ValmeZo.Language.Literals.Delete,
            Sub() Me.Delete,
            Function() ReportDefinition.AllowDelete) With {.BindVisibility = True}

        Private Sub Abrir()
            ControlItemsServidorRegistrado.RaiseOpen(ReportDefinition)
        End Sub

        Private Sub Delete()
            ControlItemsServidorRegistrado.DeleteItem(ReportDefinition)
        End Sub

    End Class

    ''' <summary>
    ''' Base for leaf nodes. It holds the server item and sets `Texto` once, at construction.
    ''' </summary>
    Public MustInherit Class NodoServerItemBase
        Inherits Nodo

        Public ReadOnly ServerItem As ServerFileDefinition

        Sub New(serverItem As ServerFileDefinition, showReadOnlyMark As Boolean)
            Me.ServerItem = serverItem

            ' The formatted read-only text is used only when the caller asks for the mark and the
            ' item reports `IsReadOnly`. Otherwise the plain name without order string is shown.
            If showReadOnlyMark AndAlso serverItem.IsReadOnly Then
                Me.Texto = String.Format(ValmeZo.Language.Literals.ParameterReadonlyBetweenSquareBrackets, serverItem.NameWithoutOrderString)
            Else
                Me.Texto = serverItem.NameWithoutOrderString
            End If

        End Sub


    End Class

End Namespace
