' Stand-in for DevExpress.Xpf.Printing and DevExpress.Drawing (DevExpress Printing for WPF): printable links that lay out WPF elements as pages and export them (image, XPS, PDF with page images, RTF, HTML), and table exports (CSV, HTML, XLSX).
Imports System.IO
Imports System.Windows.Documents
Imports System.Windows.Media.Imaging
Imports System.Windows.Xps.Packaging

Namespace DevExpress.Drawing
  ''' <summary>An image file format, converted from System.Drawing's ImageFormat.</summary>
  Public Class DXImageFormat
    Public Sub New(name As String)
      Me.Name = name
    End Sub
    Public ReadOnly Property Name As String
    Public Shared Widening Operator CType(format As System.Drawing.Imaging.ImageFormat) As DXImageFormat
      Return New DXImageFormat(format.ToString())
    End Operator
    Public Shared ReadOnly Property Png As New DXImageFormat("Png")
    Public Shared ReadOnly Property Jpeg As New DXImageFormat("Jpeg")
    Public Shared ReadOnly Property Bmp As New DXImageFormat("Bmp")
    Public Shared ReadOnly Property Gif As New DXImageFormat("Gif")
    Public Shared ReadOnly Property Tiff As New DXImageFormat("Tiff")
  End Class
End Namespace

Namespace DevExpress.Xpf.Printing

  ''' <summary>Data of one detail area of a printed document.</summary>
  Public Class CreateAreaEventArgs
    Inherits EventArgs
    Public Sub New(detailIndex As Integer)
      Me.DetailIndex = detailIndex
    End Sub
    Public ReadOnly Property DetailIndex As Integer
    Public Property Data As Object
  End Class
  Public Delegate Sub CreateAreaEventHandler(sender As Object, e As CreateAreaEventArgs)

  ''' <summary>A control that prints as a table: column captions and rows of values.</summary>
  Public Interface IPrintableControl
    Function GetPrintColumns() As String()
    Function GetPrintRows() As IList(Of Object())
  End Interface

  ''' <summary>A printable document made of pages (WPF elements), with preview, print and exports.</summary>
  Public MustInherit Class LinkBase
    Public Property DocumentName As String
    Public Property PaperKind As System.Drawing.Printing.PaperKind = System.Drawing.Printing.PaperKind.A4
    Public Property Landscape As Boolean
    Public Event CreateDocumentStarted As EventHandler
    Public Event CreateDocumentFinished As EventHandler
    Private Pages As IList(Of FrameworkElement)

    ''' <summary>Builds the pages of the document.</summary>
    Protected MustOverride Function BuildPages() As IList(Of FrameworkElement)

    ''' <summary>
    ''' This stub ignores buildPagesInBackground. It builds and lays out every page synchronously
    ''' and raises both events on the calling thread, whereas DevExpress can build pages in the
    ''' background when it is true.
    ''' </summary>
    Public Sub CreateDocument(Optional buildPagesInBackground As Boolean = False)
      RaiseEvent CreateDocumentStarted(Me, EventArgs.Empty)
      Pages = BuildPages()
      For Each p In Pages
        p.Measure(New Size(PageWidth, Double.PositiveInfinity))
        p.Arrange(New Rect(p.DesiredSize))
        p.UpdateLayout()
      Next
      RaiseEvent CreateDocumentFinished(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Page size here is always A4 at 96 DIPs per inch (210 mm / 25.4 × 96 ≈ 793.7, and 297 mm ≈
    ''' 1122.5), so PaperKind is ignored, unlike DevExpress, which sizes pages by it.
    ''' </summary>
    Private ReadOnly Property PageWidth As Double
      Get
        Return If(Landscape, 1122.5, 793.7)
      End Get
    End Property
    Private ReadOnly Property PageHeight As Double
      Get
        Return If(Landscape, 793.7, 1122.5)
      End Get
    End Property

    Private Function EnsurePages() As IList(Of FrameworkElement)
      If Pages Is Nothing Then CreateDocument()
      Return Pages
    End Function

    ''' <summary>The pages as a fixed document.</summary>
    Public Function ToFixedDocument() As FixedDocument
      Dim doc As New FixedDocument()
      For Each p In EnsurePages()
        ' Content larger than a page is scaled down to fit one page, since Stretch.Uniform works
        ' in a box no larger than the page, instead of flowing onto further pages as in
        ' DevExpress.
        Dim img As New Controls.Image With {.Source = Render(p), .Stretch = Stretch.Uniform, .Width = Math.Min(PageWidth, p.ActualWidth), .Height = Math.Min(PageHeight, p.ActualHeight)}
        Dim page As New FixedPage With {.Width = PageWidth, .Height = PageHeight}
        page.Children.Add(img)
        Dim content As New PageContent()
        DirectCast(content, Markup.IAddChild).AddChild(page)
        doc.Pages.Add(content)
      Next
      Return doc
    End Function

    Private Shared Function Render(p As FrameworkElement) As BitmapSource
      Dim w = Math.Max(1, CInt(Math.Ceiling(p.ActualWidth)))
      Dim h = Math.Max(1, CInt(Math.Ceiling(p.ActualHeight)))
      Dim bmp As New RenderTargetBitmap(w, h, 96, 96, PixelFormats.Pbgra32)
      bmp.Render(p)
      Return bmp
    End Function

    ''' <summary>All pages one under the other, as one bitmap.</summary>
    Private Function RenderAll() As BitmapSource
      Dim stack As New StackPanel With {.Background = Brushes.White}
      Dim pages = EnsurePages()
      Dim visual As New DrawingVisual()
      Dim width = pages.Select(Function(p) p.ActualWidth).DefaultIfEmpty(1).Max()
      Dim height = pages.Sum(Function(p) p.ActualHeight)
      Using dc = visual.RenderOpen()
        dc.DrawRectangle(Brushes.White, Nothing, New Rect(0, 0, width, Math.Max(1, height)))
        Dim y = 0.0
        For Each p In pages
          dc.DrawImage(Render(p), New Rect(0, y, p.ActualWidth, p.ActualHeight))
          y += p.ActualHeight
        Next
      End Using
      Dim bmp As New RenderTargetBitmap(Math.Max(1, CInt(Math.Ceiling(width))), Math.Max(1, CInt(Math.Ceiling(height))), 96, 96, PixelFormats.Pbgra32)
      bmp.Render(visual)
      Return bmp
    End Function

    Private Shared Function EncoderFor(format As String) As BitmapEncoder
      Select Case format.ToLowerInvariant()
        Case "jpeg", "jpg" : Return New JpegBitmapEncoder()
        Case "bmp", "memorybmp" : Return New BmpBitmapEncoder()
        Case "gif" : Return New GifBitmapEncoder()
        Case "tiff" : Return New TiffBitmapEncoder()
        Case "png" : Return New PngBitmapEncoder()
        Case Else : Throw New NotSupportedException("Image format " & format & " is not written by this stand-in.")
      End Select
    End Function

    Public Sub ExportToImage(path As String, format As DevExpress.Drawing.DXImageFormat)
      Dim enc = EncoderFor(format.Name)
      enc.Frames.Add(BitmapFrame.Create(RenderAll()))
      Using fs = File.Create(path)
        enc.Save(fs)
      End Using
    End Sub
    Public Sub ExportToImage(path As String)
      ExportToImage(path, DevExpress.Drawing.DXImageFormat.Png)
    End Sub

    ''' <summary>
    ''' options is ignored in this stub, and the XPS holds page bitmaps rather than the vector
    ''' content DevExpress writes.
    ''' </summary>
    Public Sub ExportToXps(path As String, options As DevExpress.XtraPrinting.XpsExportOptions)
      If File.Exists(path) Then File.Delete(path)
      Using xps As New XpsDocument(path, FileAccess.ReadWrite)
        XpsDocument.CreateXpsDocumentWriter(xps).Write(ToFixedDocument())
      End Using
    End Sub
    Public Sub ExportToXps(path As String)
      ExportToXps(path, New DevExpress.XtraPrinting.XpsExportOptions())
    End Sub

    ''' <summary>A PDF with one page per document page, each page a JPEG image of it.</summary>
    Public Overridable Sub ExportToPdf(path As String)
      ' DevExpress writes a vector PDF with text, but here each page is a quality-90 JPEG image on
      ' a page of PageWidth × 0.75 points (96 DIPs to 72 points, e.g. 793.7 → 595.3).
      Dim images = EnsurePages().Select(Function(p)
                                          Dim enc As New JpegBitmapEncoder With {.QualityLevel = 90}
                                          Dim bmp = Render(p)
                                          enc.Frames.Add(BitmapFrame.Create(New FormatConvertedBitmap(bmp, PixelFormats.Rgb24, Nothing, 0)))
                                          Using ms As New MemoryStream()
                                            enc.Save(ms)
                                            Return (ms.ToArray(), bmp.PixelWidth, bmp.PixelHeight)
                                          End Using
                                        End Function).ToList()
      PdfImageWriter.Write(path, images, PageWidth * 0.75, PageHeight * 0.75)
    End Sub

    ''' <summary>An RTF document with each page as a PNG picture.</summary>
    Public Overridable Sub ExportToRtf(path As String)
      ' This RTF, like the HTML export below, carries page pictures and no text, unlike the
      ' text-based RTF DevExpress writes.
      Dim sb As New Text.StringBuilder("{\rtf1\ansi ")
      For Each p In EnsurePages()
        Dim enc As New PngBitmapEncoder()
        Dim bmp = Render(p)
        enc.Frames.Add(BitmapFrame.Create(bmp))
        Using ms As New MemoryStream()
          enc.Save(ms)
          sb.Append("{\pict\pngblip\picw").Append(bmp.PixelWidth).Append("\pich").Append(bmp.PixelHeight).Append(" ")
          sb.Append(BitConverter.ToString(ms.ToArray()).Replace("-", "")).Append("}\par ")
        End Using
      Next
      sb.Append("}")
      File.WriteAllText(path, sb.ToString())
    End Sub

    ''' <summary>An HTML page with each document page as an embedded PNG image.</summary>
    Public Overridable Sub ExportToHtml(path As String)
      Dim sb As New Text.StringBuilder("<html><head><title>" & Net.WebUtility.HtmlEncode(DocumentName) & "</title></head><body>")
      For Each p In EnsurePages()
        Dim enc As New PngBitmapEncoder()
        enc.Frames.Add(BitmapFrame.Create(Render(p)))
        Using ms As New MemoryStream()
          enc.Save(ms)
          sb.Append("<div><img src=""data:image/png;base64,").Append(Convert.ToBase64String(ms.ToArray())).Append(""" /></div>")
        End Using
      Next
      sb.Append("</body></html>")
      File.WriteAllText(path, sb.ToString())
    End Sub

    ''' <summary>A picture document has no cells: CSV needs a table document.</summary>
    Public Overridable Sub ExportToCsv(path As String)
      ' DevExpress can export any document to CSV and XLSX. In this stub only PrintableControlLink
      ' overrides these methods, and other links throw.
      Throw New NotSupportedException("This document is made of pictures and has no table to write as CSV.")
    End Sub
    Public Overridable Sub ExportToXlsx(path As String)
      Throw New NotSupportedException("This document is made of pictures and has no table to write as XLSX.")
    End Sub

    ''' <summary>Shows the document in a window with a document viewer (which can print it).</summary>
    Public Sub ShowPrintPreviewDialog(owner As Window)
      Dim viewer As New DocumentViewer With {.Document = ToFixedDocument()}
      Dim w As New Window With {.Title = DocumentName, .Content = viewer, .Owner = owner, .Width = 900, .Height = 700}
      w.ShowDialog()
    End Sub

    ''' <summary>Prints through the system print dialog.</summary>
    Public Sub Print()
      Dim dlg As New PrintDialog()
      If dlg.ShowDialog() = True Then dlg.PrintDocument(ToFixedDocument().DocumentPaginator, DocumentName)
    End Sub
  End Class

  ''' <summary>A document of DetailCount areas, each the DetailTemplate with the data given by CreateDetail.</summary>
  Public Class SimpleLink
    Inherits LinkBase
    Public Sub New()
    End Sub
    Public Sub New(detailTemplate As DataTemplate, detailCount As Integer)
      Me.DetailTemplate = detailTemplate
      Me.DetailCount = detailCount
    End Sub
    Public Property DetailTemplate As DataTemplate
    Public Property DetailCount As Integer
    Public Event CreateDetail As CreateAreaEventHandler

    Protected Overrides Function BuildPages() As IList(Of FrameworkElement)
      Dim pages As New List(Of FrameworkElement)
      ' Each detail becomes its own page here, whereas a DevExpress SimpleLink flows several
      ' detail areas onto one page.
      For i = 0 To DetailCount - 1
        Dim e As New CreateAreaEventArgs(i)
        RaiseEvent CreateDetail(Me, e)
        Dim content = TryCast(DetailTemplate?.LoadContent(), FrameworkElement)
        If content Is Nothing Then content = New ContentPresenter With {.Content = e.Data}
        content.DataContext = e.Data
        pages.Add(content)
      Next
      Return pages
    End Function
  End Class

  ''' <summary>A table document of a printable control: pages of rows, and CSV, HTML and XLSX of the values.</summary>
  Public Class PrintableControlLink
    Inherits LinkBase
    Private ReadOnly Control As IPrintableControl
    Public Sub New(control As IPrintableControl)
      Me.Control = control
    End Sub

    Protected Overrides Function BuildPages() As IList(Of FrameworkElement)
      Dim cols = Control.GetPrintColumns()
      Dim rows = Control.GetPrintRows()
      Dim pages As New List(Of FrameworkElement)
      ' Pagination is a fixed 45 rows per page, whatever the row height or PaperKind, whereas
      ' DevExpress breaks pages by the space left on the page.
      Const rowsPerPage = 45
      Dim start = 0
      Do
        Dim grid As New Controls.Grid With {.Background = Brushes.White, .Margin = New Thickness(20)}
        For c = 0 To cols.Length - 1
          grid.ColumnDefinitions.Add(New ColumnDefinition With {.Width = GridLength.Auto})
        Next
        Dim pageRows = rows.Skip(start).Take(rowsPerPage).ToList()
        For r = 0 To pageRows.Count
          grid.RowDefinitions.Add(New RowDefinition With {.Height = GridLength.Auto})
        Next
        For c = 0 To cols.Length - 1
          Dim header As New TextBlock With {.Text = cols(c), .FontWeight = FontWeights.Bold, .Margin = New Thickness(2, 1, 8, 1)}
          Controls.Grid.SetColumn(header, c)
          grid.Children.Add(header)
        Next
        For r = 0 To pageRows.Count - 1
          For c = 0 To cols.Length - 1
            Dim v = pageRows(r)(c)
            Dim cell As New TextBlock With {.Text = If(v Is Nothing OrElse TypeOf v Is DBNull, "", Convert.ToString(v)), .Margin = New Thickness(2, 1, 8, 1)}
            Controls.Grid.SetRow(cell, r + 1)
            Controls.Grid.SetColumn(cell, c)
            grid.Children.Add(cell)
          Next
        Next
        pages.Add(grid)
        start += rowsPerPage
      Loop While start < rows.Count
      Return pages
    End Function

    Public Overrides Sub ExportToCsv(path As String)
      Dim q = Function(o As Object) As String
                Dim s = If(o Is Nothing OrElse TypeOf o Is DBNull, "", Convert.ToString(o))
                Return If(s.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0, """" & s.Replace("""", """""") & """", s)
              End Function
      Dim sb As New Text.StringBuilder
      sb.AppendLine(String.Join(",", Control.GetPrintColumns().Select(Function(c) q(c))))
      For Each r In Control.GetPrintRows()
        sb.AppendLine(String.Join(",", r.Select(Function(v) q(v))))
      Next
      File.WriteAllText(path, sb.ToString())
    End Sub

    Public Overrides Sub ExportToXlsx(path As String)
      DevExpress.XtraPrinting.XlsxWriter.Write(path, DocumentName, Control.GetPrintColumns(), Control.GetPrintRows())
    End Sub

    Public Overrides Sub ExportToHtml(path As String)
      Dim e = Function(o As Object) Net.WebUtility.HtmlEncode(If(o Is Nothing OrElse TypeOf o Is DBNull, "", Convert.ToString(o)))
      Dim sb As New Text.StringBuilder("<html><body><table><tr>")
      For Each c In Control.GetPrintColumns()
        sb.Append("<th>").Append(e(c)).Append("</th>")
      Next
      sb.Append("</tr>")
      For Each r In Control.GetPrintRows()
        sb.Append("<tr>")
        For Each v In r
          sb.Append("<td>").Append(e(v)).Append("</td>")
        Next
        sb.Append("</tr>")
      Next
      sb.Append("</table></body></html>")
      File.WriteAllText(path, sb.ToString())
    End Sub
  End Class

  ''' <summary>Writes a PDF whose pages each show one JPEG image.</summary>
  Friend NotInheritable Class PdfImageWriter
    Public Shared Sub Write(path As String, images As IList(Of (Data As Byte(), Width As Integer, Height As Integer)), pageWidth As Double, pageHeight As Double)
      Dim inv = Globalization.CultureInfo.InvariantCulture
      Using fs = File.Create(path)
        Dim offsets As New List(Of Long)
        Dim w = Sub(s As String)
                  Dim b = Text.Encoding.ASCII.GetBytes(s)
                  fs.Write(b, 0, b.Length)
                End Sub
        Dim beginObj = Sub(objNum As Integer)
                         offsets.Add(fs.Position)
                         w(objNum & " 0 obj" & vbLf)
                       End Sub
        w("%PDF-1.4" & vbLf)
        Dim n = images.Count
        beginObj(1)
        w("<< /Type /Catalog /Pages 2 0 R >>" & vbLf & "endobj" & vbLf)
        beginObj(2)
        w("<< /Type /Pages /Count " & n & " /Kids [" & String.Join(" ", Enumerable.Range(0, n).Select(Function(i) (3 + i * 3) & " 0 R")) & "] >>" & vbLf & "endobj" & vbLf)
        For i = 0 To n - 1
          Dim img = images(i)
          Dim scale = Math.Min(pageWidth / img.Width, pageHeight / img.Height)
          Dim dw = (img.Width * scale).ToString("0.##", inv)
          Dim dh = (img.Height * scale).ToString("0.##", inv)
          Dim top = (pageHeight - img.Height * scale).ToString("0.##", inv)
          Dim pageObj = 3 + i * 3
          beginObj(pageObj)
          w("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 " & pageWidth.ToString("0.##", inv) & " " & pageHeight.ToString("0.##", inv) & "] /Resources << /XObject << /Im0 " & (pageObj + 1) & " 0 R >> >> /Contents " & (pageObj + 2) & " 0 R >>" & vbLf & "endobj" & vbLf)
          beginObj(pageObj + 1)
          w("<< /Type /XObject /Subtype /Image /Width " & img.Width & " /Height " & img.Height & " /ColorSpace /DeviceRGB /BitsPerComponent 8 /Filter /DCTDecode /Length " & img.Data.Length & " >>" & vbLf & "stream" & vbLf)
          fs.Write(img.Data, 0, img.Data.Length)
          w(vbLf & "endstream" & vbLf & "endobj" & vbLf)
          Dim content = "q " & dw & " 0 0 " & dh & " 0 " & top & " cm /Im0 Do Q"
          beginObj(pageObj + 2)
          w("<< /Length " & content.Length & " >>" & vbLf & "stream" & vbLf & content & vbLf & "endstream" & vbLf & "endobj" & vbLf)
        Next
        Dim xref = fs.Position
        w("xref" & vbLf & "0 " & (offsets.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
        For Each o In offsets
          w(o.ToString("0000000000") & " 00000 n " & vbLf)
        Next
        w("trailer" & vbLf & "<< /Size " & (offsets.Count + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
      End Using
    End Sub
  End Class

End Namespace
