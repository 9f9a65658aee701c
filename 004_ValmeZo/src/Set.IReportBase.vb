' Adds two operations to report containers: importing a copy of a report into a dashboard, and
' listing every nested report.
Imports Sydadex
Imports ValmeZo.Language
Imports Sydadex.Sql

Public Module ExtensionsOfReportContainer
    <System.Runtime.CompilerServices.Extension>
    Public Function ImportReport(container As IContainer(Of IReportBase), report As Common.Report) As Common.Report
        Dim d As Common.Dashboard = Nothing
        If TypeOf container Is Common.Dashboard Then
            d = DirectCast(container, Common.Dashboard)
        ElseIf TypeOf container Is ReportContainer Then
            d = container.Cast(Of ReportContainer).Dashboard
        Else
            Throw New SydadexException(Literals.TheReportWillBeImportedInAnUnexpectedPlace)
        End If

        ' Both catalogs must share a guid. The source report's dashboard is then pointed at the
        ' target's catalog object.
        If d.CatalogGuid <> report.Dashboard.CatalogGuid Then Throw New SydadexException(Literals.TheReportsDoNotUseTheSameCatalogs)
        report.Dashboard.Catalogo = d.Catalogo


        ' A serialize and deserialize round trip yields an independent copy. Initialize binds the
        ' copy to the target dashboard, and only the copy is added.
        Dim importedReport As Common.Report = report.SydadexSerialize.SydadexDeserialize(Of Common.Report)
        importedReport.Initialize(d)

        container.AddItem(importedReport)
        Return importedReport
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Iterator Function AllReportsBase(container As IContainer(Of IReportBase)) As IEnumerable(Of IReportBase)
        ' Traversal is depth-first and pre-order. A containing B containing C yields A, B, C.
        For Each r In container.Items.EmptyIfNull
            Yield r
            If TypeOf r Is IReportContainer Then
                For Each n In DirectCast(r, IReportContainer).AllReportsBase
                    Yield n
                Next
            End If
        Next
    End Function


End Module
