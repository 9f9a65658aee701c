Imports Sydadex.Sql

''' <summary>
''' Report or folder of reports of a dashboard.
''' </summary>
Public Interface IReportBase
    Inherits IArtifact, IDocumentableBase, IDocumentableTreeItem
End Interface
