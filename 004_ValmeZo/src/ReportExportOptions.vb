' Holds the export settings for a report. The constructor defaults to exporting in the temporary
' folder, and IsEmpty tells whether every setting still has its default.
Imports System.IO
Imports Sydadex.Sql

Public Class ReportExportOptions
    Implements IReportExportOptions

    Sub New()
        ExportInTempFolder = True
    End Sub

    Public Property ExportInTempFolder As Boolean Implements IReportExportOptions.ExportInTempFolder

    Public Property ExportDirectory As DirectoryInfo Implements IReportExportOptions.ExportDirectory
    Public Property DocumentName As String Implements IReportExportOptions.DocumentName
    Public Property Title As String Implements IReportExportOptions.Title
    Public Property Author As String Implements IReportExportOptions.Author
    Public Property KeyWords As String Implements IReportExportOptions.KeyWords
    Public Property Subject As String Implements IReportExportOptions.Subject

    ''' <summary>
    ''' True only when ExportInTempFolder is still True and every other property is unset. Setting
    ''' Title to "Q1", or turning ExportInTempFolder off, makes it False.
    ''' </summary>
    Public Function IsEmpty() As Boolean
        Return ExportInTempFolder AndAlso
        ExportDirectory Is Nothing AndAlso
        DocumentName.IsNullOrEmpty AndAlso
        Title.IsNullOrEmpty AndAlso
        Author.IsNullOrEmpty AndAlso
        KeyWords.IsNullOrEmpty AndAlso
        Subject.IsNullOrEmpty
    End Function
End Class
