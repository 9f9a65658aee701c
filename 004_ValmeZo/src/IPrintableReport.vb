Imports Sydadex.Sql
Imports System.Xml.Linq

<SDL("PRINTABLE REPORT")>
Public Interface IPrintableReport
    Inherits IReportDocument, IParameterDependent

    ''' <summary>
    ''' Catalog has no setter here, so through this interface SetCatalog is the way to replace it,
    ''' and it takes the new catalog and its location in one call.
    ''' </summary>
    ReadOnly Property Catalog As ICommonCatalog
    Property CatalogLocation As IReadableFileLocation
    Property LinkedQueries As ILinkedQueries
    Property Layout As XDocument
    Property PageConfiguration As IPageConfiguration
    Property ExportOptions As IReportExportOptions
    Property SaveLocation As IFileLocation
    Event LocationChanged As EventHandler
    Sub SetCatalog(cat As ICommonCatalog, newCatalogLocation As IReadableFileLocation)
End Interface
