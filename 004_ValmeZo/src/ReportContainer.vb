' Folder node for reports: Initialize sets its own dashboard and then passes it to every item. The
' folder counts as documented when it has its own text or any nested report is documented.
Imports Crono.Documents
Imports Crono.Sql

<Image(Images16.Folder)>
Public Class ReportContainer
  Inherits ReportBase
  Implements IReportContainer

  Public Property Items As IEnumerable(Of IReportBase) Implements IReportContainer.Items

  Friend Overrides Sub Initialize(dashboard As Dashboard)
    Me.Dashboard = dashboard
    Me.Items.Initialize(dashboard)
  End Sub

  Public Overrides Function IsDocumented() As Boolean
    If Not Documentation.IsNotNullOrEmpty Then
      Return (From item In Me.AllReportsBase Where item.IsDocumented).Any
    End If
    Return True
  End Function

  Public Function DocumentationItems() As IEnumerable(Of IDocumentableTreeItem) Implements IDocumentableTreeItemContainer.DocumentationItems
    Return Me.Items
  End Function
End Class
