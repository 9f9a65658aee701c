' Stand-in for DevExpress.XtraReports.UI (DevExpress Reporting): a report is its bands and controls as read from the layout XML; printing fills the text of each control per data row (expressions in the criteria language) and the exports write the resulting lines.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml.Linq
Imports DevExpress.Data.Filtering
Imports DevExpress.Drawing
Imports DevExpress.Drawing.Printing
Imports DevExpress.XtraPrinting

Namespace DevExpress.XtraReports.UI

  Public Enum ReportUnit
    HundredthsOfAnInch
    TenthsOfAMillimeter
  End Enum

  ''' <summary>A control of a band (label, table cell...): a text, or an expression giving it.</summary>
  Public Class XRControl
    Inherits Component
    Public Property Name As String
    Public Property ControlType As String
    Public Property Text As String
    ''' <summary>The expression of the Text (from ExpressionBindings or DataBindings).</summary>
    Public Property TextExpression As String
    Public ReadOnly Property Controls As New List(Of XRControl)
  End Class

  ''' <summary>A band of a report (header, detail, footer...).</summary>
  Public Class Band
    Inherits XRControl
    Public Property BandKind As String
  End Class

  ''' <summary>A band with its own data (the report itself, or a detail report band).</summary>
  Public Class XtraReportBase
    Inherits Band
    Public Property DataSource As Object
    Public Property DataMember As String
    Public ReadOnly Property Bands As New List(Of Band)
  End Class

  Public Class DetailReportBand
    Inherits XtraReportBase
  End Class

  ''' <summary>A field computed from an expression over the rows of its data member.</summary>
  Public Class CalculatedField
    Inherits Component
    Public Property Name As String
    Public Property Expression As String
    Public Property DataSource As Object
    Public Property DataMember As String
  End Class

  ''' <summary>The report.</summary>
  Public Class XtraReport
    Inherits XtraReportBase
    Implements IServiceProvider

    Public Property ReportUnit As ReportUnit = ReportUnit.HundredthsOfAnInch
    Public Property DisplayName As String
    Public Property Landscape As Boolean
    ''' <summary>The paper of the pages (A4 in the stand-in until set).</summary>
    Public Property PaperKind As DXPaperKind = DXPaperKind.A4
    ''' <summary>The page margins in ReportUnit; Nothing leaves the stand-in's own margins (40 points).</summary>
    Public Property Margins As DXMargins
    Public ReadOnly Property CalculatedFields As New List(Of CalculatedField)
    Public Property Layout As XDocument

    Private Function GetService1(serviceType As Type) As Object Implements IServiceProvider.GetService
      If serviceType.IsInstanceOfType(Me) Then Return Me
      Return Nothing
    End Function

    ''' <summary>Reads bands, controls, texts, expressions and calculated fields from the layout XML.</summary>
    Public Sub LoadLayoutFromXml(stream As Stream, Optional ignoreErrors As Boolean = False)
      ' The ignoreErrors argument is not used, and only the root's Name, DisplayName, DataMember
      ' and Landscape, the bands with their controls and the calculated fields are read; paper
      ' kind, margins, unit and data sources keep their current values, unlike the real method,
      ' which restores the whole saved layout.
      Layout = XDocument.Load(stream)
      Dim root = Layout.Root
      Name = If(CStr(root.Attribute("Name")), Name)
      DisplayName = If(CStr(root.Attribute("DisplayName")), DisplayName)
      DataMember = If(CStr(root.Attribute("DataMember")), DataMember)
      Landscape = String.Equals(CStr(root.Attribute("Landscape")), "true", StringComparison.OrdinalIgnoreCase)
      Bands.Clear()
      Bands.AddRange(ReadBands(root.Element("Bands")))
      CalculatedFields.Clear()
      For Each f In Items(root.Element("CalculatedFields"))
        CalculatedFields.Add(New CalculatedField With {.Name = CStr(f.Attribute("Name")), .Expression = CStr(f.Attribute("Expression")), .DataMember = CStr(f.Attribute("DataMember"))})
      Next
    End Sub

    Private Shared Function Items(container As XElement) As IEnumerable(Of XElement)
      If container Is Nothing Then Return Enumerable.Empty(Of XElement)()
      Return container.Elements().Where(Function(e) e.Name.LocalName.StartsWith("Item", StringComparison.Ordinal))
    End Function

    Private Shared Function ReadBands(container As XElement) As List(Of Band)
      Dim result As New List(Of Band)
      For Each b In Items(container)
        Dim kind = If(CStr(b.Attribute("ControlType")), "DetailBand")
        Dim band As Band
        If kind.Contains("DetailReportBand") Then
          Dim dr As New DetailReportBand With {.DataMember = CStr(b.Attribute("DataMember"))}
          dr.Bands.AddRange(ReadBands(b.Element("Bands")))
          band = dr
        Else
          band = New Band
        End If
        band.BandKind = kind
        band.ControlType = kind
        band.Name = CStr(b.Attribute("Name"))
        band.Controls.AddRange(ReadControls(b.Element("Controls")))
        result.Add(band)
      Next
      Return result
    End Function

    Private Shared Function ReadControls(container As XElement) As List(Of XRControl)
      Dim result As New List(Of XRControl)
      For Each c In Items(container)
        Dim ctl As New XRControl With {.Name = CStr(c.Attribute("Name")), .ControlType = CStr(c.Attribute("ControlType")), .Text = CStr(c.Attribute("Text"))}
        Dim binding = c.Descendants().FirstOrDefault(Function(e) (e.Parent.Name.LocalName = "ExpressionBindings" AndAlso CStr(e.Attribute("PropertyName")) = "Text") OrElse
                                                               (e.Parent.Name.LocalName = "DataBindings" AndAlso CStr(e.Attribute("PropertyName")) = "Text"))
        If binding IsNot Nothing Then
          ctl.TextExpression = If(CStr(binding.Attribute("Expression")), If(CStr(binding.Attribute("DataMember")) Is Nothing, Nothing, "[" & CStr(binding.Attribute("DataMember")).Split("."c).Last() & "]"))
        End If
        ' Rows and cells of tables are nested controls.
        For Each nested In {"Rows", "Cells", "Controls"}
          ctl.Controls.AddRange(ReadControls(c.Element(nested)))
        Next
        result.Add(ctl)
      Next
      Return result
    End Function

    ''' <summary>The printed lines: each is the texts of one band's controls, detail bands once per row of their data member.</summary>
    Public Function CreateLines() As List(Of String())
      Dim lines As New List(Of String())
      AddBands(Me, lines)
      Return lines
    End Function

    Private Sub AddBands(owner As XtraReportBase, lines As List(Of String()))
      ' Printing is flattened in this stub: each band gives one line of its leaf controls' texts,
      ' with no positions, grouping, sorting or filtering, and page bands appear once, whereas the
      ' real report lays controls out at their coordinates and repeats page bands on every page.
      Dim table = FindTable(If(owner.DataSource, DataSource), owner.DataMember)
      For Each band In owner.Bands
        If TypeOf band Is DetailReportBand Then
          If DirectCast(band, DetailReportBand).DataSource Is Nothing Then DirectCast(band, DetailReportBand).DataSource = DataSource
          AddBands(DirectCast(band, DetailReportBand), lines)
        ElseIf band.BandKind.Contains("Margin") Then
          Continue For
        ElseIf band.BandKind.Contains("DetailBand") AndAlso table IsNot Nothing Then
          For Each row As DataRow In table.Rows
            AddLine(band, row, lines)
          Next
        Else
          AddLine(band, Nothing, lines)
        End If
      Next
    End Sub

    Private Sub AddLine(band As Band, row As DataRow, lines As List(Of String()))
      Dim texts = Leaves(band).Select(Function(c) TextOf(c, row)).ToArray()
      If texts.Length > 0 AndAlso texts.Any(Function(t) t.Length > 0) Then lines.Add(texts)
    End Sub

    Private Shared Iterator Function Leaves(c As XRControl) As IEnumerable(Of XRControl)
      If c.Controls.Count = 0 Then
        If Not TypeOf c Is Band Then Yield c
      Else
        For Each child In c.Controls
          For Each l In Leaves(child)
            Yield l
          Next
        Next
      End If
    End Function

    Private Function TextOf(c As XRControl, row As DataRow) As String
      If String.IsNullOrEmpty(c.TextExpression) Then Return If(c.Text, "")
      Dim value = New CriteriaEvaluator(Function(field) ReadField(row, field)).Eval(CriteriaOperator.Parse(c.TextExpression))
      Return If(value Is Nothing, "", Convert.ToString(value, Globalization.CultureInfo.CurrentCulture))
    End Function

    ''' <summary>A field of the row, or a calculated field evaluated on it.</summary>
    Private Function ReadField(row As DataRow, field As String) As Object
      ' Bands printed without a row, such as headers and footers, get Nothing for every field, so
      ' a bound label in a report header prints empty here, whereas the real report shows the
      ' first record's value there.
      If row Is Nothing Then Return Nothing
      Dim name = field.Split("."c).Last()
      If row.Table.Columns.Contains(name) Then Return If(TypeOf row(name) Is DBNull, Nothing, row(name))
      Dim calc = CalculatedFields.FirstOrDefault(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
      If calc IsNot Nothing AndAlso Not String.IsNullOrEmpty(calc.Expression) Then
        Return New CriteriaEvaluator(Function(f) ReadField(row, f)).Eval(CriteriaOperator.Parse(calc.Expression))
      End If
      Return Nothing
    End Function

    Private Shared Function FindTable(source As Object, member As String) As DataTable
      If TypeOf source Is DataTable Then Return DirectCast(source, DataTable)
      Dim ds = TryCast(source, DataSet)
      If ds Is Nothing OrElse ds.Tables.Count = 0 Then Return Nothing
      If String.IsNullOrEmpty(member) Then Return ds.Tables(0)
      Dim name = member.Split("."c).Last()
      Return If(ds.Tables.Contains(name), ds.Tables(name), Nothing)
    End Function

    Public Sub ExportToText(stream As Stream, options As TextExportOptions)
      Dim o = If(options, New TextExportOptions)
      WriteText(stream, String.Join(Environment.NewLine, CreateLines().Select(Function(l) String.Join(o.Separator, l))), o.Encoding)
    End Sub

    Public Sub ExportToCsv(OutputStream As Stream, options As CsvExportOptions)
      Dim o = If(options, New CsvExportOptions)
      Dim q = Function(s As String) If(s.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0, """" & s.Replace("""", """""") & """", s)
      WriteText(OutputStream, String.Join(Environment.NewLine, CreateLines().Select(Function(l) String.Join(o.Separator, l.Select(q)))), o.Encoding)
    End Sub

    Public Sub ExportToHtml(stream As Stream, options As HtmlExportOptions)
      ' The options are ignored: no character set is declared, the output is always UTF-8, and the
      ' page is a bare table of the lines instead of the real layout.
      Dim table As New XElement("table", CreateLines().Select(Function(l) New XElement("tr", l.Select(Function(t) New XElement("td", t)))))
      Dim html As New XElement("html", New XElement("head", New XElement("title", If(DisplayName, Name))), New XElement("body", table))
      WriteText(stream, html.ToString(), System.Text.Encoding.UTF8)
    End Sub

    Public Sub ExportToXlsx(stream As Stream, options As XlsxExportOptions)
      Dim lines = CreateLines()
      Dim tmp = Path.GetTempFileName() & ".xlsx"
      Try
        ' Only SheetName is read from the options, and the first printed line becomes the header
        ' row; since every line holds strings, every cell is text, whereas the real export keeps
        ' values and formatting according to TextExportMode.
        XlsxWriter.Write(tmp, If(options?.SheetName, "Sheet1"), If(lines.FirstOrDefault(), {}), lines.Skip(1).Select(Function(l) l.Cast(Of Object).ToArray()))
        Dim bytes = File.ReadAllBytes(tmp)
        stream.Write(bytes, 0, bytes.Length)
      Finally
        If File.Exists(tmp) Then File.Delete(tmp)
      End Try
    End Sub

    ''' <summary>A PDF of the lines in Helvetica on the report's paper (landscape when the report is) inside its margins, paginated.</summary>
    Public Sub ExportToPdf(stream As Stream, options As PdfExportOptions)
      Dim size = PaperSize()
      Dim w = If(Landscape, Math.Max(size.Width, size.Height), Math.Min(size.Width, size.Height))
      Dim h = If(Landscape, Math.Min(size.Width, size.Height), Math.Max(size.Width, size.Height))
      Dim m = If(Margins, New DXMargins(0, 0, 0, 0))
      ' With Margins left Nothing each margin is 40 points here; set margins convert by
      ' ReportUnit, e.g. 100 hundredths of an inch give 72 points. The right margin is never used,
      ' and lines are not wrapped.
      Dim pt = Function(v As Single) If(Margins Is Nothing, 40.0, ToPoints(v))
      ' Texts are joined by three spaces in 10-point Helvetica with 13-point leading, so A4
      ' portrait with 40-point margins holds floor(762/13) = 58 lines per page; DocumentOptions'
      ' Author and Subject are ignored.
      PdfTextWriter.Write(stream, CreateLines().Select(Function(l) String.Join("   ", l)).ToList(), w, h, pt(m.Left), pt(m.Top), pt(m.Bottom), If(options?.DocumentOptions?.Title, If(DisplayName, Name)))
    End Sub

    ''' <summary>Width and height of the paper in points; A4 for a kind with no size here (Custom).</summary>
    Private Function PaperSize() As (Width As Integer, Height As Integer)
      Select Case PaperKind
        Case DXPaperKind.Letter : Return (612, 792)
        Case DXPaperKind.Tabloid, DXPaperKind.Ledger : Return (792, 1224)
        Case DXPaperKind.Legal : Return (612, 1008)
        Case DXPaperKind.Statement : Return (396, 612)
        Case DXPaperKind.Executive : Return (522, 756)
        Case DXPaperKind.A3 : Return (842, 1191)
        Case DXPaperKind.A5 : Return (420, 595)
        Case DXPaperKind.B4 : Return (709, 1001)
        Case DXPaperKind.B5 : Return (516, 729)
        Case DXPaperKind.A6 : Return (298, 420)
        Case Else : Return (595, 842)
      End Select
    End Function

    Private Function ToPoints(value As Single) As Double
      Select Case ReportUnit
        Case ReportUnit.TenthsOfAMillimeter : Return value * 72.0 / 254.0
        Case ReportUnit.HundredthsOfAnInch : Return value * 72.0 / 100.0
        Case Else : Return value * 72.0 / 96.0
      End Select
    End Function

    Private Shared Sub WriteText(stream As Stream, text As String, encoding As System.Text.Encoding)
      Dim bytes = encoding.GetBytes(text)
      stream.Write(bytes, 0, bytes.Length)
    End Sub
  End Class

  ''' <summary>Writes lines of text as a PDF with the standard Helvetica font (WinAnsi text).</summary>
  Friend NotInheritable Class PdfTextWriter
    Public Shared Sub Write(stream As Stream, lines As IList(Of String), w As Integer, h As Integer, marginLeft As Double, marginTop As Double, marginBottom As Double, title As String)
      Dim inv = Globalization.CultureInfo.InvariantCulture
      Const size = 10, leading = 13
      Dim perPage = Math.Max(1, CInt(Math.Floor((h - marginTop - marginBottom) / leading)))
      Dim pages = Enumerable.Range(0, Math.Max(1, CInt(Math.Ceiling(lines.Count / perPage)))).Select(Function(p) lines.Skip(p * perPage).Take(perPage).ToList()).ToList()
      Dim enc = Text.Encoding.Latin1
      Dim offsets As New List(Of Long)
      Dim put = Sub(s As String)
                  Dim b = enc.GetBytes(s)
                  stream.Write(b, 0, b.Length)
                End Sub
      Dim start = stream.Position
      Dim obj = Sub(n As Integer, body As String)
                  offsets.Add(stream.Position - start)
                  put(n & " 0 obj" & vbLf & body & vbLf & "endobj" & vbLf)
                End Sub
      Dim esc = Function(s As String) s.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)")
      put("%PDF-1.4" & vbLf)
      obj(1, "<< /Type /Catalog /Pages 2 0 R >>")
      obj(2, "<< /Type /Pages /Count " & pages.Count & " /Kids [" & String.Join(" ", Enumerable.Range(0, pages.Count).Select(Function(i) (4 + i * 2) & " 0 R")) & "] >>")
      obj(3, "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>")
      For i = 0 To pages.Count - 1
        Dim content As New Text.StringBuilder("BT /F1 " & size & " Tf " & leading & " TL " & marginLeft.ToString("0.##", inv) & " " & (h - marginTop).ToString("0.##", inv) & " Td" & vbLf)
        For Each l In pages(i)
          content.Append("(" & esc(l) & ") Tj T*" & vbLf)
        Next
        content.Append("ET")
        obj(4 + i * 2, "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 " & w & " " & h & "] /Resources << /Font << /F1 3 0 R >> >> /Contents " & (5 + i * 2) & " 0 R >>")
        Dim body = content.ToString()
        obj(5 + i * 2, "<< /Length " & enc.GetByteCount(body) & " >>" & vbLf & "stream" & vbLf & body & vbLf & "endstream")
      Next
      Dim infoNum = offsets.Count + 1
      obj(infoNum, "<< /Title (" & esc(If(title, "")) & ") >>")
      Dim xref = stream.Position - start
      put("xref" & vbLf & "0 " & (offsets.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
      For Each o In offsets
        put(o.ToString("0000000000", inv) & " 00000 n " & vbLf)
      Next
      put("trailer" & vbLf & "<< /Size " & (offsets.Count + 1) & " /Root 1 0 R /Info " & infoNum & " 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
    End Sub
  End Class

End Namespace
