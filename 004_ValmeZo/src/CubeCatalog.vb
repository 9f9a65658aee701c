Imports Sydadex.Sql

Partial Public Class CubeCatalog

    ''' <summary>
    ''' The query joining every atomic query of the cube; the business items take their columns
    ''' and the tables their aliases from it.
    ''' </summary>
    <NoSerialize>
    Public Property FullJoinQuery As ISydadexConsulta

    Public Sub WriteDocumentation(text As String) Implements IDocumentable.WriteDocumentation
        Me.WriteDocumentationFor(Me, text)
    End Sub

    Public Function DocumentationItems() As IEnumerable(Of IDocumentableTreeItem) Implements IDocumentableTreeItemContainer.DocumentationItems
        ' Items not implementing the tree interface are skipped.
        Return Items.EmptyIfNull.OfType(Of IDocumentableTreeItem)()
    End Function

    Public Function DocumentationParent() As IDocumentableTreeItemContainer Implements IDocumentableTreeItem.DocumentationParent
        ' The catalog is the root of the documentation tree.
        Return Nothing
    End Function

    Public Function IsDocumented() As Boolean Implements IDocumentable.IsDocumented
        ' Documented if the catalog has its own text or any of its items is documented.
        If Not Me.ExistsDocumentation() Then
            Return Me.AllItems.Any(Function(item As ICommonBusinessItem) item.IsDocumented)
        End If
        Return True
    End Function

    Public Function ReadDocumentation() As String Implements IDocumentable.ReadDocumentation
        Return Me.ReadDocumentationOf(Me)
    End Function

    Private _User As AuthenticatedUser
End Class
