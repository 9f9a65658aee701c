' Engine action that renders a printable report definition to a PDF, text, XLSX, HTML or CSV file
' with DevExpress reporting, and optionally mails the result. Invoke checks SourceFile and
' defaults OutputDirectory, then runs the sub-actions from CreateActions. These are a TaskAction
' that calls GenerateReport, followed by a SendMailAction only when SendMail is set. Both use
' OutputFile, whose timestamp comes from CurrentDate, so the mailed attachment is the file that
' was written.
Imports System.IO
Imports DevExpress.XtraReports.UI
Imports DevExpress.Printing
Imports DevExpress.XtraPrinting
Imports ValmeZo
Imports Crono.Sql

<SDL("GENERATE PRINTABLE REPORT")>
<CategoryAttribute("Ejecución")>
Public Class GeneratePrintableReportAction
    Inherits ValmeZo.EngineAction

    Public Property SourceFile As FileInfo

    Public Property OutputDirectory As DirectoryInfo

    ''' Nombre del archivo de salida sin extensión
    Public Property Name As String

    Public Property Extension As FileExtensions = FileExtensions.Pdf

    Public Property AttachTimestamp As Boolean

    Public Property SendMail As Boolean

    Public Property Subject As String

    Public Property ToAdresses As IEnumerable(Of String)

    Public Property Content As String

    ''' <summary>
    ''' Captured once when the object is created, so every read of OutputFile gives the same
    ''' timestamped name.
    ''' </summary>
    Public ReadOnly Property CurrentDate As Date = Date.Now


    ''' <summary>
    ''' Computed on each read. For example, with Name empty, SourceFile Sales.repx, AttachTimestamp
    ''' set and no OutputDirectory, the file is named "Sales" plus a space and the ISO date, uses
    ''' the Pdf extension and goes in the temp directory.
    ''' </summary>
    Public ReadOnly Property OutputFile As FileInfo
        Get
            Dim actual_directory = OutputDirectory.IfIsNull(CronoDirectories.TempDirectory)
            Dim actual_name = Name.NullIfEmpty.IfIsNull(SourceFile.NameWithoutExtension)
            If AttachTimestamp Then
                actual_name &= " " & CurrentDate.IsoDateForFilename
            End If
            Return actual_directory.Combine(actual_name, Extension)
        End Get
    End Property

    Public Overrides Sub Invoke(engine As Common.EngineContext)
        If SourceFile Is Nothing Then Throw New CronoException(String.Format(Language.Literals.TheParameterParameterHasNotBeenDefined, NameOf(SourceFile)))
        If OutputDirectory Is Nothing Then OutputDirectory = CronoDirectories.TempDirectory

        ' The sub-actions run in the order CreateActions yields them, so the report exists before
        ' any mail is sent.
        SubActions.Execute(engine)
    End Sub

    Private Sub GenerateReport(engine As Common.EngineContext)
        Dim printable_report = PrintableReport.Open(SourceFile.ToFileLocation)
        Using report = printable_report.CreateXtraReport(True, True)
        ' The export goes to memory first. An unsupported Extension throws NotImplementedException
        ' before anything is written to disk.
        Using ms As New MemoryStream
            Select Case Extension
                Case FileExtensions.Pdf
                    report.ExportToPdf(ms, printable_report.GeneratePDFExportOptions)
                Case FileExtensions.Txt
                    report.ExportToText(ms, New TextExportOptions With {.Encoding = System.Text.Encoding.UTF8})
                Case FileExtensions.Xlsx
                    report.ExportToXlsx(ms, Nothing)
                Case FileExtensions.Html
                    report.ExportToHtml(ms, Nothing)
                Case FileExtensions.Csv
                    report.ExportToCsv(OutputStream:=ms, options:=New CsvExportOptions With {.Encoding = System.Text.Encoding.UTF8})
                Case Else
                    Throw New NotImplementedException(Language.Literals.NotImplementedFormat)
            End Select

            ms.Position = 0
            ' The output directory is created if needed, so a new OutputDirectory path does not
            ' make the write fail.
            OutputFile.Directory.CreateIfNotExists()
            OutputFile.WriteBytes(ms.ToByteArray)
        End Using
        End Using
    End Sub

    Public Overrides Function ToString() As String

        Return Language.Literals.GeneratePrintableReport
    End Function

    Protected Overrides Iterator Function CreateActions() As IEnumerable(Of Common.EngineAction)
        Yield New TaskAction(AddressOf GenerateReport, Language.Literals.GenerateReport)

        If SendMail Then
            ' Subject and Content are passed as expressions, and the single attachment is
            ' OutputFile.
            Yield New Common.SendMailAction With {.ToAddresses = Me.ToAdresses, .Subject = Me.Subject.ToExpression(Of String)(), .Content = Me.Content.ToExpression(Of String)(), .Attachments = {OutputFile}}
        End If
    End Function
End Class
