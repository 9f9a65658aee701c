Imports System.Runtime.CompilerServices

Public Module ExtensionesDeFileDefinition

    ''' <summary>
    ''' An item with no Location is treated as a directory.
    ''' </summary>
    <Extension>
    Public Function IsDirectory(file As IFileDefinition) As Boolean
        Return file.Location Is Nothing
    End Function

    <Extension>
    Public Function AllCatalogs(catalogDefinition As ICatalogDefinition) As IEnumerable(Of ICatalogDefinition)
        Return catalogDefinition?.AllItems.Where(Function(cat) Not cat.IsDirectory)
    End Function
    <Extension>
    Public Function AllReports(reportDefinition As IReportDefinition) As IEnumerable(Of IReportDefinition)
        Return reportDefinition?.AllItems.Where(Function(rep) Not rep.IsDirectory)
    End Function

End Module
