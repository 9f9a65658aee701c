Imports System.Runtime.CompilerServices
Imports ClosedXML.Excel

Public Module ExtensionesDeDataSetExcel

    ''' <summary>
    ''' A workbook with one worksheet per table, named after it. The caller saves and disposes it.
    ''' </summary>
    <Extension>
    Public Function ToExcelWorkbook(ds As Data.DataSet) As XLWorkbook
        Dim wb As New XLWorkbook()
        For Each dt As Data.DataTable In ds.Tables
            ' Sheet names are limited to 31 characters and must differ.
            Dim name = If(dt.TableName.IsNullOrEmpty, $"Sheet{wb.Worksheets.Count + 1}", dt.TableName)
            If name.Length > 31 Then name = name.Substring(0, 31)
            If wb.Worksheets.Contains(name) Then name = $"{name.Substring(0, Math.Min(name.Length, 27))}_{wb.Worksheets.Count + 1}"
            wb.Worksheets.Add(dt, name)
        Next
        Return wb
    End Function

End Module
