' Exports the result of a query to a CSV file. Invoke requires both FileName and Query, loads
' every row into a DataTable, writes the whole text using Separator (a comma by default) and logs
' the row count.
Imports System.Data
Imports Crono.Sql
Imports System.IO

<SDL("CSV")>
<CategoryAttribute("Bulk")>
Public Class CsvAction
    Inherits EngineAction

    Public Property Separator As Char = ","c
    Public Property FileName As FileInfo
    Public Property Query As IQueryStatement

    Sub New()
    End Sub

    Public Sub New(csv As CsvStatement, Optional folder As DirectoryInfo = Nothing)
        Me.Separator = csv.Separator
        ' The statement's file path is resolved against the given folder.
        Me.FileName = csv.File.ToFileInfo(New GenericPathString(folder))
        Me.Query = csv.Query
    End Sub

    Public Overrides Sub Invoke(engine As EngineContext)
        Dim file = FileName
        If file Is Nothing Then Throw New SydadexException(Language.Literals.TheDestinationFileOutputMustBeDefined)
        If Query Is Nothing Then Throw New SydadexException(Language.Literals.NullQueryParameterExceptionMessage)
        Dim dt = GetDataTable(engine)
        ' The full CSV text is built in memory and then written in a single call.
        file.WriteText(dt.ToCSV(Separator))
        Me.Logger.WriteLine(String.Format(Language.Literals.ExportFinishedParenthesesParameterRows, dt.Rows.Count))
    End Sub

    Public Function GetDataTable(engine As EngineContext) As DataTable
        Return Query.ExecuteReturningAllRows(engine)
    End Function


End Class
