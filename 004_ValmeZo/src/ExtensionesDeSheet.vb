' Makes this sheet the only visible sheet of its report; a sheet without a report is left
' unchanged.
Imports Sydadex.Sql

Public Module ExtensionesDeSheet

    <Runtime.CompilerServices.Extension>
    Public Sub SetSelected(sheet As Sheet)
        If sheet.Report Is Nothing Then Exit Sub
        sheet.Report.Sheets.EmptyIfNull.ForEach(Sub(s) s.EsVisible = sheet Is s)
    End Sub

End Module
