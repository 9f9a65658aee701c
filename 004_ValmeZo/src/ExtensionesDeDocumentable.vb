' Turns IDocumentable items into HTML pages in a Documentation folder under the temp directory,
' and opens them. OpenDocumentation dispatches on the item's kind. Business items and catalogs use
' their own openers. Tree items regenerate their whole tree. Any other item has its Markdown
' converted to XHTML and written to a file named from its Guid and name. The link and list-item
' helpers build on the same DocumentationFile path, so links and written pages agree.
Imports System.IO
Imports System.Xml.Linq
Imports Sydadex.Sql

Public Module ExtensionesDeDocumentable
    <System.Runtime.CompilerServices.Extension>
    Public Sub OpenDocumentation(doc As IDocumentable)
        If TypeOf doc Is ICommonBusinessItem Then
            doc.Cast(Of ICommonBusinessItem).OpenItemDocumentation
        ElseIf TypeOf doc Is ICommonCatalog Then
            doc.Cast(Of ICommonCatalog).OpenCatalogDocumentation
        Else
            Dim file = doc.GenerateDocumentationFile
            ' A Nothing result or a file not on disk leads to the not-documented message rather
            ' than starting a missing file.
            If file IsNot Nothing AndAlso file.ExistsNow Then
                file.Start()
            Else
                Box(String.Format(Common.Language.Literals.ParameterIsNotDocumented, doc.Name))
            End If
        End If
    End Sub

    <System.Runtime.CompilerServices.Extension>
    Public Function GenerateDocumentationFile(doc As IDocumentable) As FileInfo
        If TypeOf doc Is ICommonBusinessItem Then
            Return DirectCast(doc, ICommonBusinessItem).GenerateBusinessItemDocumentationFile
        ElseIf TypeOf doc Is IDocumentableTreeItem Then
            ' Every page is written from the root down first, so breadcrumb and navigation links
            ' lead to files that exist; the item's own file is returned only if it is documented.
            DirectCast(doc, IDocumentableTreeItem).GenerateAllDocumentationFiles
            Return If(doc.IsDocumented, doc.DocumentationFile, Nothing)
        End If
        Dim xhtml = doc.GenerateDocumentationHtml
        ' Nothing means there is no documentation text, so no file is written.
        If xhtml Is Nothing Then Return Nothing
        Dim file = doc.DocumentationFile
        file.WriteText(xhtml.ToString)
        Return file
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function GenerateDocumentationHtml(doc As IDocumentable) As XDocument
        If TypeOf doc Is IDocumentableTreeItem Then
            Return DirectCast(doc, IDocumentableTreeItem).GenerateExtendedDocumentationHtml
        Else
            Dim documentation = doc.ReadDocumentation
            Return If(documentation.IsNotNullOrEmpty, documentation.NiceMarkdownTransform(Nothing), Nothing)
        End If
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function DocumentationFile(doc As IDocumentable) As FileInfo
        Return doc.DocumentationDirectory.Combine(doc.DocumentationFileName, FileExtensions.html)
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function DocumentationDirectory(doc As IDocumentable) As DirectoryInfo
        ' The folder is created on each call if absent, so callers can write into it directly.
        Dim dir = TempDirectory.CombineDirectory("Documentation")
        dir.CreateIfNotExists
        Return dir
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function DocumentationFileName(doc As IDocumentable) As String
        ' The Guid prefix keeps two items with the same name, such as two called "Sales", from
        ' sharing one file.
        Return $"{doc.Guid}-{doc.Name.NiceUrlName}"
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function DefaultDocumentationTitle(doc As IDocumentable) As String
        Return $"# {doc.Name}"
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function GenerateListItem(doc As IDocumentable) As XElement
        Dim listItem = New XElement("li")
        ' Undocumented items appear as plain text, so no link points at a page that is never
        ' written.
        If doc.IsDocumented Then
            listItem.AddElement(doc.GenerateDocumentationLink)
        Else
            listItem.Add(doc.Name)
        End If
        Return listItem
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function GenerateDocumentationLink(doc As IDocumentable) As XElement
        Dim file = doc.DocumentationFile
        Dim tag As New XElement("a", doc.Name)
        tag.AddAttribute("href", file.RelativePathFrom(doc.DocumentationDirectory))
        Return tag
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function ReadDocumentationOrDefault(doc As IDocumentable) As String
        Dim documentation = doc.ReadDocumentation
        Return If(
            documentation.IsNotNullOrEmpty,
            documentation,
            doc.DefaultDocumentationTitle
        )
    End Function

End Module
