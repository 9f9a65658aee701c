' Stand-in for DevExpress.Export and DevExpress.XtraPrinting (DevExpress Printing): export options and the .xlsx table writer (ClosedXML).
Namespace DevExpress.Export
  Public Interface IDataAwareExportOptions
    Property AllowHorzLines As DevExpress.Utils.DefaultBoolean
    Property AllowVertLines As DevExpress.Utils.DefaultBoolean
    Property AllowCellMerge As DevExpress.Utils.DefaultBoolean
  End Interface
End Namespace

Namespace DevExpress.XtraPrinting
  Public Enum TextExportMode
    Value
    Text
  End Enum

  Public Class ExportOptionsBase
  End Class

  Public Class XlsxExportOptions
    Inherits ExportOptionsBase
    Public Sub New()
    End Sub
    Public Sub New(mode As TextExportMode)
      TextExportMode = mode
    End Sub
    Public Property TextExportMode As TextExportMode
    Public Property SheetName As String = "Sheet1"
  End Class

  Public Class XlsxExportOptionsEx
    Inherits XlsxExportOptions
    Implements DevExpress.Export.IDataAwareExportOptions
    Public Sub New()
    End Sub
    Public Sub New(mode As TextExportMode)
      MyBase.New(mode)
    End Sub
    ''' <summary>
    ''' Left unset, these three properties start at DefaultBoolean.True (value 0) in this stub,
    ''' whereas the real options default to DefaultBoolean.Default; ExportToXlsx here never reads
    ''' them.
    ''' </summary>
    Public Property AllowHorzLines As DevExpress.Utils.DefaultBoolean Implements DevExpress.Export.IDataAwareExportOptions.AllowHorzLines
    Public Property AllowVertLines As DevExpress.Utils.DefaultBoolean Implements DevExpress.Export.IDataAwareExportOptions.AllowVertLines
    Public Property AllowCellMerge As DevExpress.Utils.DefaultBoolean Implements DevExpress.Export.IDataAwareExportOptions.AllowCellMerge
  End Class

  Public Class XpsExportOptions
    Inherits ExportOptionsBase
  End Class

  Public Class PdfExportOptions
    Inherits ExportOptionsBase
    Public Property DocumentOptions As New PdfDocumentOptions
  End Class
  Public Class PdfDocumentOptions
    Public Property Title As String
    Public Property Author As String
    Public Property Subject As String
  End Class

  Public Class TextExportOptions
    Inherits ExportOptionsBase
    Public Property Encoding As System.Text.Encoding = System.Text.Encoding.UTF8
    Public Property Separator As String = vbTab
  End Class

  Public Class CsvExportOptions
    Inherits TextExportOptions
    Public Sub New()
      Separator = ","
    End Sub
  End Class

  Public Class HtmlExportOptions
    Inherits ExportOptionsBase
    Public Sub New()
    End Sub
    Public Sub New(characterSet As String)
      Me.CharacterSet = characterSet
    End Sub
    Public Property CharacterSet As String
    Public Property Title As String
  End Class


  ''' <summary>Writes a table (header and rows) to an .xlsx file with ClosedXML: values are kept as values.</summary>
  Public NotInheritable Class XlsxWriter
    Public Shared Sub Write(path As String, sheetName As String, headers As String(), rows As IEnumerable(Of Object()), Optional gridLines As Boolean = True)
      Using wb As New ClosedXML.Excel.XLWorkbook()
        Dim ws = wb.Worksheets.Add(If(String.IsNullOrEmpty(sheetName), "Sheet1", sheetName))
        For c = 0 To headers.Length - 1
          ws.Cell(1, c + 1).Value = headers(c)
        Next
        Dim r = 2
        For Each row In rows
          For c = 0 To row.Length - 1
            ws.Cell(r, c + 1).Value = ToCellValue(row(c))
          Next
          r += 1
        Next
        ws.ShowGridLines = gridLines
        wb.SaveAs(path)
      End Using
    End Sub
    Private Shared Function ToCellValue(v As Object) As ClosedXML.Excel.XLCellValue
      If v Is Nothing OrElse TypeOf v Is DBNull Then Return ClosedXML.Excel.Blank.Value
      If TypeOf v Is Boolean Then Return CBool(v)
      If TypeOf v Is Date Then Return CDate(v)
      If TypeOf v Is TimeSpan Then Return CType(v, TimeSpan)
      If TypeOf v Is Byte OrElse TypeOf v Is Short OrElse TypeOf v Is Integer OrElse TypeOf v Is Long OrElse TypeOf v Is Single OrElse TypeOf v Is Double OrElse TypeOf v Is Decimal Then Return Convert.ToDouble(v)
      Return Convert.ToString(v, Globalization.CultureInfo.CurrentCulture)
    End Function
  End Class
End Namespace

