' Extension helpers that walk the dashboard, report, sheet and data panel object graph: null-safe
' lookups upward from a panel or sheet, and recursive passes downward that set parent links,
' initialize reports or flatten containers. Filtering rules decide which predicates reach a sheet
' and which panels a panel predicate reaches. CopySheet relies on these parent links, because
' IsAffectedByPanelPredicate and NameNotNull read panel.Sheet.
Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Public Module ExtensionesDeReport
    Private Const DefaultPanelName As String = "Panel 1"
    <Extension()> Public Function Dashboard(panel As IPanel) As IDashboard
        ' Each link in panel, sheet, report is checked, so a detached panel yields Nothing rather
        ' than an exception.
        If panel Is Nothing Then Return Nothing
        Dim sheet = panel.Sheet
        If sheet Is Nothing Then Return Nothing
        Return Dashboard(sheet)
    End Function

    <Extension()> Public Function Dashboard(sheet As ISheet) As IDashboard
        If sheet Is Nothing Then Return Nothing
        Return sheet.Report?.Dashboard
    End Function

    <Extension()> Public Function NameNotNull(panel As IPanel) As String
        If Not Sydadex.Sql.ExtensionesDeEnumerable.IsNullOrEmpty(panel.Name) Then Return panel.Name
        ' Fallback name uses the one-based position on the sheet, so the third panel gets index 3
        ' in the format.
        If panel.Sheet IsNot Nothing Then Return String.Format(Language.Literals.PanelParameter, panel.Sheet.Panels.IndexOf(panel) + 1)
        Return DefaultPanelName
    End Function

    <Extension()> Public Function SheetNameFromGuid(report As IReport, sheetGuid As String) As String
        If report Is Nothing Then Return Nothing
        Dim sheets = report.Sheets
        If sheets Is Nothing Then Return Nothing
        Return sheets.EmptyIfNull.FirstOrDefault(Function(sheet) sheet.Guid = sheetGuid)?.Nombre
    End Function

    <Extension()> Public Function IsAffectedBy(sheet As ISheet, p As PredicateBase) As Boolean
        ' A Global predicate affects every sheet; otherwise the sheet's Guid must be listed in
        ' SheetsFiltered, and an empty list affects none.
        If p.SheetFilterMode = SheetFilterMode.[Global] Then Return True
        Return Not p.SheetsFiltered.IsNullOrEmpty AndAlso p.SheetsFiltered.Contains(sheet.Guid)
    End Function

    <Extension()> Public Function IsAffectedByPanelPredicate(panel As IPanel, panelOwner As IPanel, pred As PredicateBase) As Boolean
        ' Panels on different sheets never affect each other, whatever the filter mode.
        If panelOwner.Sheet Is Nothing OrElse panelOwner.Sheet IsNot panel.Sheet Then Return False
        If pred.PanelFilterMode = PanelFilterMode.AllPanels OrElse panel Is panelOwner Then Return True
        ' Example: with the owner at index 1, a panel at index 3 is affected and a panel at index
        ' 0 is not.
        If pred.PanelFilterMode = PanelFilterMode.NextPanels Then Return panelOwner.Sheet.Panels.IndexOf(panelOwner) <= panelOwner.Sheet.Panels.IndexOf(panel)
        ' The owner itself already returned True above, so this mode returns False for any other
        ' panel.
        If pred.PanelFilterMode = PanelFilterMode.OwnerPanel Then Return panel Is panelOwner
        Return pred.PanelsFiltered.Contains(panel.Guid)
    End Function

    <Extension()> Friend Sub InitializeSheets(report As IReport, catalog As ICommonCatalog)
        For Each sheet In report.Sheets
            LogTime.Log($"InitializeSheet ({sheet.Nombre})", Sub() sheet.Initialize(catalog, report))
        Next
    End Sub

    <Extension()> Public Sub ExecuteAll(report As IReport)
        ' ToList materializes the panels before the flags are set; every panel is marked before
        ' ExecutePendingPanels runs.
        Panels(report).ToList.ForEach(Sub(p) p.Expired = True)
        report.ExecutePendingPanels()
    End Sub

    <Extension()> Public Function Panels(report As IReport) As IEnumerable(Of DataPanel)
        Return report.Sheets.SelectMany(Function(s) s.Paneles)
    End Function

    <Extension()> Public Function CopySheet(report As Report, sheet As Sheet) As Sheet
        ' A serialize and deserialize round trip gives a copy that shares no objects with the
        ' original sheet.
        Dim snew = ExtensionesDeObject_Sql.SydadexDeserialize(Of Sheet)(sheet.SydadexSerialize)
        snew.Guid = Maths.CreateGuid(8)
        snew.Report = report
        ' NextAvaliableName is given the copied name and the existing sheet names, so the copy
        ' does not take a name already used in the report.
        snew.Nombre = report.Sheets.NextAvaliableName(Function(s) s.Nombre, snew.Nombre)
        ' Panels are pointed at the copy, because panel filtering compares panel.Sheet by
        ' reference.
        For Each panel In snew.Layout.DataPanels
            panel.Sheet = snew
        Next
        snew.Initialize(sheet.Dashboard.Catalogo, report)
        ' Predicates are chosen using the original sheet, so SheetsFiltered is matched against the
        ' original Guid, not the new one.
        snew.PredicatesThatAffectsMe = report?.PredicatesThatAffects(sheet).ToList
        ' The copy is placed right after the original sheet.
        report.Sheets.Insert(report.Sheets.IndexOf(sheet) + 1, snew)
        Return snew
    End Function

    <Extension()> Public Sub Initialize(items As IEnumerable(Of IReportBase), dashboard As Dashboard)
        SessionInformation.Add("InitializeAllReports", Sub()
                                                          For Each child In items.EmptyIfNull
                                                              ' DirectCast requires every item to be a ReportBase;
                                                              ' the loop runs inside the "InitializeAllReports"
                                                              ' session entry.
                                                              DirectCast(child, ReportBase).Initialize(dashboard)
                                                          Next
                                                      End Sub)
    End Sub

    <Extension()> Public Sub SetParents(items As IEnumerable(Of IReportBase), dashboard As Dashboard)
        For Each child In items.EmptyIfNull
            child.Dashboard = dashboard
            ' Reports push the link down to sheets and then panels; containers recurse with the
            ' same dashboard, so nesting depth is unlimited.
            If TypeOf child Is Report Then
                child.Cast(Of Report).Sheets.SetParents(child)
            ElseIf TypeOf child Is ReportContainer Then
                child.Cast(Of ReportContainer).Items.SetParents(dashboard)
            End If
        Next
    End Sub

    <Extension()> Private Sub SetParents(sheets As IEnumerable(Of Sheet), report As Report)
        For Each sheet In sheets.EmptyIfNull
            sheet.Report = report
            sheet.Layout.DataPanels.SetParents(sheet)
        Next
    End Sub

    <Extension()> Private Sub SetParents(panels As IEnumerable(Of DataPanel), sheet As Sheet)
        For Each p In panels.EmptyIfNull
            p.Sheet = sheet
        Next
    End Sub

    <Extension()> Public Function PredicatesThatAffects(report As Report, sheet As Sheet) As IEnumerable(Of PredicateBase)
        Return report.Predicados.Predicados.Where(Function(p) sheet.IsAffectedBy(p))
    End Function

    <Extension()> Public Function FindParentOf(container As IContainer(Of IReportBase), report As IReportBase) As IContainer(Of IReportBase)
        ' Depth-first search by reference; returns the container directly holding the report, or
        ' Nothing when it is absent anywhere below.
        For Each child In container.Items
            If child Is report Then Return container
            If TypeOf child Is IContainer(Of IReportBase) Then
                Dim parent = FindParentOf(child, report)
                If parent IsNot Nothing Then Return parent
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Lazily flattens nested containers depth-first in list order; items that are neither reports
    ''' nor containers are skipped.
    ''' </summary>
    <Extension()> Public Iterator Function ActualReports(items As IEnumerable(Of IReportBase)) As IEnumerable(Of Report)
        For Each child In items.EmptyIfNull
            If TypeOf child Is Report Then
                Yield DirectCast(child, Report)
            ElseIf TypeOf child Is IReportContainer Then
                For Each item In ActualReports(DirectCast(child, IReportContainer).Items)
                    Yield item
                Next
            End If
        Next
    End Function

End Module
