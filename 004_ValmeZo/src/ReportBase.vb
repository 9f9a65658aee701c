''' <summary>
''' Base for report tree nodes. It stores Guid, Name, Dashboard and Documentation text, and reads
''' and writes that text for IDocumentable. It finds its documentation parent through Dashboard,
''' which must be set first. Subclasses decide IsDocumented and implement Initialize to attach a
''' dashboard.
''' </summary>
Public MustInherit Class ReportBase
  Implements IReportBase

  Public MustOverride Function IsDocumented() As Boolean Implements IDocumentable.IsDocumented
  Public Function ReadDocumentation() As String Implements IDocumentable.ReadDocumentation
    Return Documentation
  End Function

  Public Sub WriteDocumentation(text As String) Implements IDocumentable.WriteDocumentation
    Documentation = text
  End Sub

  Public Overridable Property Dashboard As Dashboard Implements IArtifact.Dashboard
  Public Function DocumentationParent() As IDocumentableTreeItemContainer Implements IDocumentableTreeItem.DocumentationParent
    Return Dashboard.FindParentOf(Me)
  End Function

  Public Property Guid As String Implements IArtifactBase.Guid
  Public Overridable Property Name As String Implements IArtifactBase.Name
  Public Property Documentation As String Implements IDocumentableBase.Documentation

  Friend MustOverride Sub Initialize(dashboard As Dashboard)
End Class
