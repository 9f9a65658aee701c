' Export settings: a flag for exporting to the temporary folder, declared default True, alongside
' an ExportDirectory and the document's name, title, author, keywords and subject.
#Region "PANEL REPORT"

<Sql.SDL("REPORT EXPORT OPTIONS")>
Public Interface IReportExportOptions
    <Sql.DefaultValue(True)> Property ExportInTempFolder As Boolean
    Property ExportDirectory As IO.DirectoryInfo
    Property DocumentName As String
    Property Title As String
    Property Author As String
    Property KeyWords As String
    Property Subject As String
End Interface

#End Region
