' Fills a catalog or report definition's Items by reflection. For each subdirectory it builds a
' new instance of the definition's own runtime type and keeps it only if that instance has items.
' It then adds one instance for each top-level file with the matching extension. Subdirectory
' entries come first, and Items is replaced rather than appended to.
Imports Sydadex.Sql

Public Module ExtensionesDeServerFileDefinition
    <Runtime.CompilerServices.Extension>
    Public Sub BuildItems(catalogDefinition As ICatalogDefinition, dir As IDirectoryLocation)
        ' GetConstructor returns Nothing when the runtime type lacks a public constructor taking
        ' IDirectoryLocation or IFileLocation, and the Invoke calls below then fail.
        Dim ctor1 = catalogDefinition.GetType.GetConstructor({GetType(IDirectoryLocation)})
        Dim ctor2 = catalogDefinition.GetType.GetConstructor({GetType(IFileLocation)})
        Dim items As New List(Of ICatalogDefinition)
        For Each d In dir.GetDirectories
            Dim catalog As ICatalogDefinition = ctor1.Invoke({d})
            ' A subdirectory that yields no items is dropped, which prunes empty folders
            ' recursively; file entries are added without this check.
            If catalog.Items.EmptyIfNull.Count <> 0 Then items.Add(catalog)
        Next
        For Each f In dir.GetFilesTopDirectory(FileExtensions.metadata)
            items.Add(ctor2.Invoke({f}))
        Next
        catalogDefinition.Items = items
    End Sub
    <Runtime.CompilerServices.Extension>
    Public Sub BuildItems(reportDefinition As IReportDefinition, dir As IDirectoryLocation)
        Dim ctor1 = reportDefinition.GetType.GetConstructor({GetType(IDirectoryLocation)})
        Dim ctor2 = reportDefinition.GetType.GetConstructor({GetType(IFileLocation)})
        Dim items As New List(Of IReportDefinition)
        For Each d In dir.GetDirectories
            Dim report As IReportDefinition = ctor1.Invoke({d})
            If report.Items.EmptyIfNull.Count <> 0 Then items.Add(report)
        Next

        For Each f In dir.GetFilesTopDirectory(FileExtensions.rep)
            items.Add(ctor2.Invoke({f}))
        Next
        reportDefinition.Items = items
    End Sub

    <Runtime.CompilerServices.Extension>
    Public Function Localizator(def As IFileDefinition) As String
        Return def?.Location?.Localizator
    End Function

    End Module
