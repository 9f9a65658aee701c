Imports Sydadex.Sql

''' <summary>
''' Folders are themselves IReportBase, so IContainer(Of IReportBase) lets folders nest.
''' </summary>
<SDL("REPORT FOLDER")>
Public Interface IReportContainer
    Inherits IReportBase, IDocumentableTreeItemContainer, IContainer(Of IReportBase)
End Interface
