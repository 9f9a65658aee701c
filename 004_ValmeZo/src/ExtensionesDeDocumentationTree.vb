' Builds linked HTML documentation for a tree of IDocumentableTreeItem nodes. Generation starts at
' the root, found by climbing DocumentationParent, then writes pages depth-first. Each page is the
' item's Markdown as XHTML. A breadcrumb of its ancestors is put in front, and containers get a
' nested list of their descendants at the end. Breadcrumb and list entries are links only for
' documented items, which matches the pages actually written.
Imports System.Xml.Linq
Imports Sydadex.Sql

Public Module ExtensionesDeDocumentationTree

    <System.Runtime.CompilerServices.Extension>
    Public Function DocumentationRootElement(doc As IDocumentableTreeItem) _
        As IDocumentableTreeItemContainer

        Dim parent = doc.DocumentationParent
        ' Recursion climbs to the topmost ancestor; that item has no parent and must itself be a
        ' container, otherwise NotImplementedException is thrown.
        If parent IsNot Nothing Then Return parent.DocumentationRootElement
        If TypeOf doc Is IDocumentableTreeItemContainer Then
            Return DirectCast(doc, IDocumentableTreeItemContainer)
        End If
        Throw New NotImplementedException
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Sub GenerateAllDocumentationFiles(doc As IDocumentableTreeItem)
        doc.DocumentationRootElement.GenerateDocumentationFiles
    End Sub

    <System.Runtime.CompilerServices.Extension>
    Private Sub GenerateDocumentationFiles(doc As IDocumentableTreeItem)
        Dim html = doc.GenerateExtendedDocumentationHtml
        ' An undocumented item gets no page, and returning here also skips all of its descendants,
        ' even documented ones.
        If html Is Nothing Then Return

        doc.DocumentationFile.WriteText(html.ToString)
        If TypeOf doc Is IDocumentableTreeItemContainer Then
            Dim containerDoc = DirectCast(doc, IDocumentableTreeItemContainer)
            For Each subdoc In containerDoc.DocumentationItems
                subdoc.GenerateDocumentationFiles
            Next
        End If
    End Sub

    <System.Runtime.CompilerServices.Extension>
    Public Function GenerateExtendedDocumentationHtml(
        doc As IDocumentableTreeItem
    ) As XDocument

        ' Only documented items get HTML; ReadDocumentationOrDefault supplies a "# Name" heading
        ' when the text is empty.
        Return If(
            doc.IsDocumented,
            doc.GenerateExtendedDocumentationHtml(doc.ReadDocumentationOrDefault),
            Nothing
        )
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function GenerateExtendedDocumentationHtml(
        doc As IDocumentableTreeItem, documentation As String
    ) As XDocument

        Dim xdoc = documentation.NiceMarkdownTransform(Nothing)
        ' Single requires the Markdown transform to produce exactly one div and throws on none or
        ' several; the breadcrumb and the navigation both go inside it.
        Dim container As XElement = xdoc.Root.DescendantsNamed("div").Single
        container.AddFirst(doc.GenerateBreadcrumb)
        doc.AddDocumentationSubItemsNavigationTreeIfNeededTo(container)
        Return xdoc
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function GenerateBreadcrumb(doc As IDocumentableTreeItem) As XElement
        Dim tag As New XElement("ul")
        tag.AddAttribute("class", "breadcrumb")
        tag.AddElement("li", doc.Name)
        For Each parent In doc.AllParents
            tag.AddFirst(parent.GenerateListItem)
        Next
        Return tag
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function DocumentationSubItemsNavigationTree(doc As IDocumentableTreeItemContainer) As XElement
        ' A container with no items gets Nothing, so no empty ul is emitted.
        If Not doc.DocumentationItems.IsNotNullOrEmpty Then Return Nothing
        Dim list = New XElement("ul")
        For Each item In doc.DocumentationItems
            list.Add(item.GenerateDocumentationListElement)
        Next
        Return list
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function GenerateDocumentationListElement(doc As IDocumentableTreeItem) As XElement
        Dim listElement = doc.GenerateListItem
        ' This call recurses back through DocumentationSubItemsNavigationTree, so every level of
        ' descendants nests under its parent's list item.
        doc.AddDocumentationSubItemsNavigationTreeIfNeededTo(listElement)
        Return listElement
    End Function


    <System.Runtime.CompilerServices.Extension>
    Private Sub AddDocumentationSubItemsNavigationTreeIfNeededTo(
        doc As IDocumentableTreeItem,
        linksContainer As XElement
    )
        If Not TypeOf doc Is IDocumentableTreeItemContainer Then Return
        Dim link = DirectCast(doc, IDocumentableTreeItemContainer).DocumentationSubItemsNavigationTree
        If link Is Nothing Then Return
        linksContainer.AddElement(link)
    End Sub

    <System.Runtime.CompilerServices.Extension>
    Public Iterator Function AllParents(doc As IDocumentableTreeItem) As IEnumerable(Of IDocumentableTreeItemContainer)
        Dim parent = doc.DocumentationParent
        ' Yields nothing for a root; deeper items climb one level per recursive call, nearest
        ' ancestor first.
        If parent Is Nothing Then Return
        Yield parent
        For Each item In parent.AllParents
            Yield item
        Next
    End Function
End Module
