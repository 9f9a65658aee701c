Imports DevExpress.Drawing
Imports DevExpress.Drawing.Printing
Imports DevExpress.XtraReports.UI
Imports ValmeZo

Namespace Reports

''' <summary>
''' The designer's and printing's side of a printable report, found by the core through its
''' service locator: what the report's data set needs beyond one table per linked query (the
''' fields of each query before any data is read, the master-detail relations between a query and
''' the queries under it), and the page settings of the report.
''' </summary>
Public Class PrintableReportService
    Implements IPrintableReportService

    Public Sub OnCreateDataset(report As PrintableReport, loadData As Boolean, ds As DataSet) Implements IPrintableReportService.OnCreateDataset
        If report Is Nothing OrElse ds Is Nothing OrElse Not report.HasLinkedQueries Then Return
        Dim queries = report.LinkedQueries.AllDescendants.OfType(Of LinkedQuery).Where(Function(q) Not String.IsNullOrEmpty(q.Name)).ToList()
        ' Without data the tables come with no columns; the designer lists the fields of
        ' each query from its own columns instead.
        For Each query In queries
            Dim table = If(ds.Tables.Contains(query.Name), ds.Tables(query.Name), Nothing)
            If table IsNot Nothing AndAlso table.Columns.Count = 0 Then AddColumns(table, query)
        Next
        For Each query In queries.Where(Function(q) q.Parent IsNot Nothing)
            AddRelation(ds, query)
        Next
    End Sub

    ''' <summary>
    ''' The columns the query selects, as its SELECT names them: the keys of the queries above
    ''' it first, then its enabled columns with their hyperlink and id columns.
    ''' </summary>
    Private Shared Sub AddColumns(table As DataTable, query As LinkedQuery)
        Dim add = Sub(name As String, type As Type)
                      If Not String.IsNullOrEmpty(name) AndAlso Not table.Columns.Contains(name) Then table.Columns.Add(name, If(type, GetType(Object)))
                  End Sub
        For Each col In query.ParentKeys.Concat(CType(query.Columns, IEnumerable(Of QueryColumn))).Where(Function(c) c.IsEnabled)
            If Not String.IsNullOrEmpty(col.Alias) Then add(col.AliasInterno, col.BusinessItem()?.DataType)
            If col.HasHyperlinkFieldDefined Then add(col.HyperlinkColumnAlias, GetType(String))
            If col.HasIdDefined Then add(col.BusinessItem().IdColumnAlias(), Nothing)
        Next
    End Sub

    ''' <summary>
    ''' The relation from the parent query's table to this query's table on the keys it
    ''' inherits, named after the query, so a detail band's data member is "Parent.Query".
    ''' Without keys, or when the tables lack them, the query stays unrelated.
    ''' </summary>
    Private Shared Sub AddRelation(ds As DataSet, query As LinkedQuery)
        If ds.Relations.Contains(query.Name) OrElse Not ds.Tables.Contains(query.Parent.Name) OrElse Not ds.Tables.Contains(query.Name) Then Return
        Dim parentTable = ds.Tables(query.Parent.Name)
        Dim childTable = ds.Tables(query.Name)
        Dim keys = query.ParentKeys.Select(Function(k) k.AliasInterno).Where(Function(k) Not String.IsNullOrEmpty(k)).Distinct.ToList()
        If keys.Count = 0 OrElse Not keys.All(Function(k) parentTable.Columns.Contains(k) AndAlso childTable.Columns.Contains(k)) Then Return
        Dim parentColumns = keys.Select(Function(k) parentTable.Columns(k)).ToArray()
        Dim childColumns = keys.Select(Function(k) childTable.Columns(k)).ToArray()
        If parentColumns.Zip(childColumns).Any(Function(p) p.First.DataType IsNot p.Second.DataType) Then Return
        ' No constraints: a detail row whose master is not in the data is printed under none.
        ds.Relations.Add(New DataRelation(query.Name, parentColumns, childColumns, False))
    End Sub

    ''' <summary>
    ''' The report's paper, orientation and margins from the printable report's page settings.
    ''' A paper name the report engine does not know leaves its paper; margins are in the
    ''' report's unit (tenths of a millimetre, as the report is created), and four zeros mean
    ''' none were chosen, so the layout's stay.
    ''' </summary>
    Public Sub UpdatePageConfiguration(xtraReport As IServiceProvider, printableReport As PrintableReport) Implements IPrintableReportService.UpdatePageConfiguration
        Dim config = printableReport?.PageConfiguration
        Dim report = If(TryCast(xtraReport, XtraReport), TryCast(xtraReport?.GetService(GetType(XtraReport)), XtraReport))
        If config Is Nothing OrElse report Is Nothing Then Return

        Dim kind As DXPaperKind
        If Not String.IsNullOrWhiteSpace(config.PaperKind) AndAlso [Enum].TryParse(config.PaperKind.Trim(), True, kind) AndAlso [Enum].IsDefined(kind) Then
            report.PaperKind = kind
        End If
        report.Landscape = config.IsLandscape
        If config.MarginLeft <> 0 OrElse config.MarginRight <> 0 OrElse config.MarginTop <> 0 OrElse config.MarginBottom <> 0 Then
            report.Margins = New DXMargins(config.MarginLeft, config.MarginRight, config.MarginTop, config.MarginBottom)
        End If
    End Sub

End Class
End Namespace
