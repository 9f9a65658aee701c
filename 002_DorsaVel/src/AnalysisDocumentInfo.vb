' Summarizes a dashboard as document info. The base constructor records the catalog and data
' source details, then this constructor counts the reports, their sheets, the panels and the query
' columns, and copies the dashboard's location and Guid.
Imports ValmeZo
Imports Sydadex.Sql
Public Class AnalysisDocumentInfo : Inherits DocumentInfo

    Public Property Guid As String
    Public Property ReportsCount As Integer?
    Public Property SheetsCount As Integer?
    Public Property PanelsCount As Integer?
    Public Property ColumnsCount As Integer?

    Public Property DocumentLocation As String

    Public Sub New(dashboard As Common.Dashboard)
        MyBase.New(dashboard.CatalogDefinition, dashboard.Catalogo)
        Dim reports = dashboard.AllReportsBase.OfType(Of Common.Report)().ToList
        ReportsCount = reports.EmptyIfNull.Count
        SheetsCount = reports.Sum(Function(r) r.Sheets.EmptyIfNull.Count)
        PanelsCount = dashboard.AllPanels.Count

        ' A panel with no query, or a query with no column list, adds 0 to the total instead of
        ' failing.
        ColumnsCount = dashboard.AllPanels.Sum(Function(p) (p.Consulta?.Columns?.Count).IfIsNull(0))

        DocumentLocation = dashboard.ReportDefinition?.Localizator
        Guid = dashboard.Guid
    End Sub
End Class
