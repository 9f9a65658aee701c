Imports System.Runtime.CompilerServices
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports ValmeZo
Imports Sydadex.Sql

Public Module ExtensionesDePrintableReport

    ''' <summary>
    ''' The report engine's report of a printable report: its layout and page settings, and a data
    ''' set with one table per linked query (filled from the catalog's connection when loadData is
    ''' set, empty otherwise); setDataMembers binds detail bands and calculated fields to their
    ''' tables as the layout names them.
    ''' </summary>
    <Extension()>
    Public Function CreateXtraReport(printable As PrintableReport, loadData As Boolean, setDataMembers As Boolean) As XtraReport
        Dim report As New XtraReport
        report.InitializeProperties()
        report.LoadPrintableDocument(printable)
        Dim data = printable.CreateDataSet(loadData)
        report.DataSource = data
        Statics.PrintableReportService?.OnCreateDataset(printable, loadData, data)
        If setDataMembers Then report.SetDataMembersFromLayout(printable)
        Return report
    End Function

    ''' <summary>
    ''' One table per linked query (at every depth), named after it; rows only when loadData is
    ''' set.
    ''' </summary>
    <Extension()>
    Public Function CreateDataSet(printable As PrintableReport, loadData As Boolean) As DataSet
        Dim data As New DataSet(printable.DefaultFileName)
        If Not printable.HasLinkedQueries Then Return data
        Dim connection As IDataSource = Nothing
        If loadData Then
            connection = If(printable.Catalog?.CustomConnection, TryCast(printable.Catalog, ICatalog)?.DataSource)
            If connection Is Nothing Then Throw New SydadexException($"{printable.DefaultFileName}: the catalog has no connection")
        End If
        For Each query In printable.LinkedQueries.AllDescendants
            Dim table As DataTable
            If loadData Then
                table = connection.ExecuteQuery(New SydadexSqlExecutionRequest(DirectCast(query, LinkedQuery).SydadexSql, printable.Catalog.EngineContext)).Copy
            Else
                table = New DataTable
            End If
            table.TableName = query.Name
            data.Tables.Add(table)
        Next
        Return data
    End Function

    ''' <summary>
    ''' PDF options of the report: its name as the document title.
    ''' </summary>
    <Extension()>
    Public Function GeneratePDFExportOptions(printable As PrintableReport) As PdfExportOptions
        Dim options As New PdfExportOptions
        options.DocumentOptions.Title = printable.DefaultFileName
        options.DocumentOptions.Author = Environment.UserName
        Return options
    End Function

End Module
