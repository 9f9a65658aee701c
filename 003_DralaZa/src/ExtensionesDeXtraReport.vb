' Extension methods that prepare a DevExpress XtraReport from a PrintableReport: setting units,
' loading the XML layout and page setup, then copying data-member bindings from the layout onto
' the report, its detail-report bands and its calculated fields. Every binding write in
' SetDataMembersFromLayout goes through an IPrintableReportSetValueService, which defaults to
' PrintableReportSetValueService.
Imports System.Runtime.CompilerServices
Imports ValmeZo
Imports Sydadex.Sql
Imports DevExpress.XtraReports.UI

Public Module ExtensionesDeXtraReport

    <Extension()>
    Public Sub InitializeProperties(report As XtraReport)
        report.ReportUnit = ReportUnit.TenthsOfAMillimeter
    End Sub

    <Extension()>
    Public Sub LoadPrintableDocument(report As XtraReport, printable As PrintableReport)
        report.LoadLayoutFromXml(printable.Layout.ToString().ToStream(), False)
        report.Name = printable.FileName
        report.DisplayName = printable.FileName

        ' Page setup is applied only when configured; a registered service takes over all of it,
        ' while the fallback copies just the orientation.
        If printable.PageConfiguration IsNot Nothing Then
            Dim possiblePrintableReportService = Statics.PrintableReportService
            If possiblePrintableReportService IsNot Nothing Then
                possiblePrintableReportService.UpdatePageConfiguration(report, printable)
            Else
                report.Landscape = printable.PageConfiguration.IsLandscape
            End If
        End If
    End Sub

    <Extension()>
    Public Sub SetDataMembersFromLayout(dxReport As XtraReport, printableReport As PrintableReport, Optional setValueService As IPrintableReportSetValueService = Nothing)

        If setValueService Is Nothing Then
            setValueService = New PrintableReportSetValueService()
        End If

        Dim layoutDocument = printableReport.Layout

        ' With no layout, the data member falls back to the first linked query's name, or Nothing
        ' when there are no queries.
        If layoutDocument Is Nothing Then
            setValueService.SetValue(dxReport, Function(rep) rep.DataMember, printableReport.LinkedQueries?.Items?.FirstOrDefault()?.Name)
            Exit Sub
        End If

        setValueService.SetValue(dxReport, Function(rep) rep.DataMember, layoutDocument.Root.GetAttribute("DataMember"))

        Dim bandList = layoutDocument.Root.GetChild("Bands")

        ' Only XtraReportBase bands (detail reports) are bound; each inherits the report's
        ' DataSource, and takes a DataMember from the first node anywhere under Bands whose Name
        ' matches, keeping its own when none matches.
        For Each dxband As Band In dxReport.Bands
            If TypeOf dxband Is XtraReportBase Then
                Dim descBand = DirectCast(dxband, XtraReportBase)
                setValueService.SetValue(descBand, Function(b) b.DataSource, dxReport.DataSource)
                Dim bandNode = bandList.Descendants().FirstOrDefault(Function(node) node.GetAttribute("Name") = descBand.Name)

                If bandNode IsNot Nothing Then
                    setValueService.SetValue(descBand, Function(b) b.DataMember, bandNode.GetAttribute("DataMember"))
                End If
            End If
        Next

        Dim calculatedFieldsList = layoutDocument.Root.GetChild("CalculatedFields")

        ' Calculated fields follow the same pattern: shared DataSource, DataMember only from a
        ' Name-matched node.
        For Each calculateField In dxReport.CalculatedFields
            setValueService.SetValue(calculateField, Function(f) f.DataSource, dxReport.DataSource)
            Dim calculateFieldNode = calculatedFieldsList.Descendants().FirstOrDefault(Function(node) node.GetAttribute("Name") = calculateField.Name)
            If calculateFieldNode IsNot Nothing Then
                setValueService.SetValue(calculateField, Function(b) b.DataMember, calculateFieldNode.GetAttribute("DataMember"))
            End If
        Next
    End Sub

End Module
