' Stand-in for TheArtOfDev.HtmlRenderer.WinForms.HtmlRender (HTML Renderer for WinForms): renders the text of an HTML fragment (paragraphs, line breaks, table rows with cells in columns) to a bitmap; no CSS.
Imports System.Drawing
Imports System.Text.RegularExpressions

Namespace TheArtOfDev.HtmlRenderer.WinForms
  Public NotInheritable Class HtmlRender
    Private Sub New()
    End Sub

    ''' <summary>Renders the HTML to an image sized to its text (within maxWidth/maxHeight when they are above 0).</summary>
    Public Shared Function RenderToImage(html As String, maxWidth As Integer, maxHeight As Integer, backgroundColor As Object, cssData As Object, stylesheetLoad As Object, imageLoad As Object) As Image
      Dim rows = ToRows(html)
      Using font As New Font(FontFamily.GenericSansSerif, 9.0F), probe As New Bitmap(1, 1), g = Graphics.FromImage(probe)
        Dim columns = rows.Select(Function(r) r.Count).DefaultIfEmpty(0).Max()
        Dim widths(Math.Max(0, columns - 1)) As Single
        For Each r In rows
          For c = 0 To r.Count - 1
            widths(c) = Math.Max(widths(c), g.MeasureString(r(c), font).Width + 8)
          Next
        Next
        Dim lineHeight = font.GetHeight(g) + 4
        Dim w = CInt(Math.Ceiling(Math.Max(1, widths.Sum())))
        Dim h = CInt(Math.Ceiling(Math.Max(1, lineHeight * rows.Count)))
        If maxWidth > 0 Then w = Math.Min(w, maxWidth)
        If maxHeight > 0 Then h = Math.Min(h, maxHeight)
        Dim bmp As New Bitmap(w, h)
        Using dg = Graphics.FromImage(bmp)
          dg.Clear(If(TypeOf backgroundColor Is Color, CType(backgroundColor, Color), Color.White))
          Dim y = 0.0F
          For Each r In rows
            Dim x = 0.0F
            For c = 0 To r.Count - 1
              dg.DrawString(r(c), font, Brushes.Black, x + 4, y + 2)
              x += widths(c)
            Next
            y += lineHeight
          Next
        End Using
        Return bmp
      End Using
    End Function

    ''' <summary>Lines of cells: each table row or block of text is a line, each table cell a cell.</summary>
    Private Shared Function ToRows(html As String) As List(Of List(Of String))
      Dim s = Regex.Replace(If(html, ""), "<(script|style)[^>]*>.*?</\1>", "", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
      s = Regex.Replace(s, "</t[dh]\s*>", ChrW(1), RegexOptions.IgnoreCase)
      s = Regex.Replace(s, "<br\s*/?>|</(p|div|tr|li|h\d|table)\s*>", vbLf, RegexOptions.IgnoreCase)
      s = Regex.Replace(s, "<[^>]+>", "")
      s = Net.WebUtility.HtmlDecode(s)
      Dim rows As New List(Of List(Of String))
      For Each line In s.Split(ControlChars.Lf)
        Dim cells = line.Split(ChrW(1)).Select(Function(c) Regex.Replace(c, "\s+", " ").Trim()).ToList()
        If cells.Count > 1 AndAlso cells.Last() = "" Then cells.RemoveAt(cells.Count - 1)
        If cells.Any(Function(c) c.Length > 0) Then rows.Add(cells)
      Next
      Return rows
    End Function
  End Class
End Namespace
