' A panel report that is both a report and a documentation tree container. It holds its sheets in
' an ObservableCollection, so adding or removing a sheet raises CollectionChanged. NewSheet and
' InsertNewSheet each return the created Sheet.
#Region "REPORT"

<Sql.SDL("PANEL REPORT")>
Public Interface IReport
    Inherits IReportBase
    Inherits IDocumentableTreeItemContainer

    Property IsVisible As Boolean
    Property Predicates As Sql.ISydadexConsulta
    Property ReportPredicates As IEnumerable(Of IQueryPredicateBase)
    Property Sheets As ObjectModel.ObservableCollection(Of Sheet)

    Function NewSheet() As Sheet
    Function InsertNewSheet(index As Integer) As Sheet
    Sub ExecutePendingPanels()

End Interface

#End Region
