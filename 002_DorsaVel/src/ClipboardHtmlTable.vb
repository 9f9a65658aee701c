' Builds clipboard output for a set of DataRows over chosen columns: a styled HTML table, a full
' HTML document, tab-separated text, or a rendered image. TableElement builds the table once and
' caches it, and HtmlCode, HtmlElement and Image all reuse that cached element, so they show
' Columns and Rows as they were at first access. HtmlElement moves the cached table into a new
' body on each call. Cell text comes from each column's StringValue, and cells of columns not
' aligned left get the "number" class plus an align attribute.
Imports System.Text
Imports System.Data
Imports System.Xml.Linq
Imports System.Windows.Media
Imports ValmeZo
Imports Crono.Sql

''' <summary>
''' Tabla para tratamiento de estas
''' </summary>
Public Class ClipboardHtmlTable
    ''' <summary>
    ''' CSS class set on cells of columns not aligned left; the rules in Style give it right text
    ''' alignment.
    ''' </summary>
    Friend Const NumberClassName As String = "number"
    ''' <summary>
    ''' Columnas
    ''' </summary>
    Friend ReadOnly Columns As IEnumerable(Of ClipboardHtmlColumn)
    ''' <summary>
    ''' Filas
    ''' </summary>
    Friend ReadOnly Rows As IEnumerable(Of DataRow)

    ''' <summary>
    ''' Tabla para tratamiento de estas
    ''' </summary>
    Public Sub New(ByVal cols As IEnumerable(Of ClipboardHtmlColumn), ByVal filas As IEnumerable(Of DataRow))
        Me.Columns = cols
        Me.Rows = filas
    End Sub

    ''' <summary>
    ''' Tabla con todas las columnas y filas de un DataTable
    ''' </summary>
    Public Sub New(ByVal table As DataTable)
        ' Each DataColumn becomes a ClipboardHtmlColumn, whose constructor right-aligns numeric
        ' types; ToList takes a fixed snapshot of columns and rows, so later passes over them see
        ' the same items.
        Me.New(table.Columns.Cast(Of DataColumn).Select(Function(c) New ClipboardHtmlColumn(c)).ToList, table.Rows.Cast(Of DataRow).ToList)
    End Sub

    Private _TableElement As XElement
    ''' <summary>
    ''' Retorna el código HTML
    ''' </summary>
    Public ReadOnly Property TableElement As XElement
        Get
            ' Built only on first access; changes to the columns or rows after that do not reach
            ' the cached table.
            If _TableElement Is Nothing Then
                _TableElement = New XElement(XName.Get("table"),
                                     New XAttribute(XName.Get("cellpadding"), "3"),
                                     New XAttribute(XName.Get("cellspacing"), "0"),
                                     New XAttribute(XName.Get("border"), "1"),
                                     New XAttribute(XName.Get("bordercolor"), "#000000"),
                                     New XAttribute(XName.Get("rules"), "all"))
                _TableElement.AddStyle(TableStyle)
                ' Header cells are bold, with a background of the entry assembly's main color
                ' written as hex without alpha; their text goes inside a white font element.
                Dim tdHeader = $"font-weight: 700;background-color: {EntryAssembly.MainColor.ToMediaColor.ToHexWithoutAlpha};"
                Dim trHeader As XElement = _TableElement.AddElement(New XElement(XName.Get("tr")))
                For Each col In Columns
                    Dim htmlCell As XElement = trHeader.AddElement(New XElement(XName.Get("td")))
                    ' The align value is the lowercased enum name, so Right gives "right".
                    If Not col.Alignment = Alignment.Left Then
                        htmlCell.AddClass(NumberClassName)
                        htmlCell.AddAttribute("align", col.Alignment.ToString.ToLower)
                    End If
                    htmlCell.AddStyle(tdHeader)
                    htmlCell.AddElement(New XElement(XName.Get("font"), New XAttribute(XName.Get("color"), "#FFFFFF"))).AddText(col.DisplayName)
                Next
                For Each r In Rows
                    _TableElement.AddElement(RowCode(r))
                Next
            End If
            Return _TableElement
        End Get
    End Property

    ''' <summary>
    ''' Retorna el código HTML
    ''' </summary>
    Public ReadOnly Property HtmlCode As String
        Get
            Return TableElement.ToString
        End Get
    End Property

    ''' <summary>
    ''' Retorna el código (Tabular) de formato tabular de la tabla
    ''' </summary>
    Public ReadOnly Property TabularCode As String
        Get
            Dim str As New StringBuilder
            Dim headers = Columns.Select(Function(c) c.DisplayName).Join(vbTab)
            str.AppendLine(headers)
            For Each row In Rows
                ' Tabs inside values become spaces so each value stays in its own tab-separated
                ' column.
                str.AppendLine(Columns.Select(Function(col) col.StringValue(row).Replace(vbTab, " ")).Join(vbTab))
            Next
            Return str.ToString
        End Get
    End Property

    ''' <summary>
    ''' Retorna el elemento tabla
    ''' </summary>
    ''' <param name="r">Fila de la tabla a retornar</param>
    Private Function RowCode(ByVal r As DataRow) As XElement
        Dim htmlRow As New XElement(XName.Get("tr"))
        For Each col In Columns
            Dim value As String = col.StringValue(r)
            Dim trd As XElement = htmlRow.AddElement(New XElement(XName.Get("td")))
            If Not col.Alignment = Alignment.Left Then
                trd.AddClass(NumberClassName)
                trd.AddAttribute("align", col.Alignment.ToString.ToLower)
            End If
            ' Only a column with a Forereground color wraps its text in a font element carrying
            ' that color; other cells get plain text.
            If col.Forereground IsNot Nothing Then
                Dim font As XElement = trd.AddElement(New XElement(XName.Get("font")))
                font.AddAttribute("color", CType(col.Forereground, Color).ToHexWithoutAlpha)
                font.AddText(value)
            Else
                trd.AddText(value)
            End If
        Next
        Return htmlRow
    End Function

    ''' <summary>
    ''' Retorna el elemento HTML
    ''' </summary>
    Public ReadOnly Property HtmlElement As XElement
        Get
            Dim html As XElement = New XElement(XName.Get("html"))
            Dim head As XElement = html.AddElement(New XElement(XName.Get("head")))
            Dim body As XElement = html.AddElement(New XElement(XName.Get("body")))
            Dim styleElement As XElement = head.AddElement(New XElement(XName.Get("style")))
            Dim stylestr As New StringBuilder
            Dim tableHtml As XElement = TableElement
            ' The table alone is rendered to an image just to measure its width, and the image is
            ' disposed at once; if rendering gives Nothing the width falls back to 800.
            Dim measured = tableHtml.HtmlToImage
            Dim withWidth As Integer? = (measured?.Width).IfIsNull(800)
            measured?.Dispose()
            ' A table narrower than 800 px gets an explicit width 1.3 times its measured width, so
            ' a measured 500 gives "table {width:650px}"; at 800 or more, or when measuring
            ' failed, no width rule is written.
            If withWidth < 800 Then
                withWidth = CType(withWidth * 1.3, Integer?)
                stylestr.AppendLine("table {width:" & withWidth & "px}")
            End If
            stylestr.AppendLine(Style)
            stylestr.AppendLine(Style)
            ' Written after Style, this rule comes later in the sheet and so replaces the .5pt
            ' borders with 1px borders.
            stylestr.AppendLine("table, th, td {border: 1px solid black;}")
            styleElement.Add(stylestr.ToString)
            ' In LINQ to XML, adding an element that already has a parent adds a copy, so the
            ' cached table is detached first and the same instance moves into this body.
            If tableHtml.Parent IsNot Nothing Then tableHtml.Remove()
            body.AddElement(tableHtml)
            Return html
        End Get
    End Property

    ''' <summary>
    ''' Retorna el estilo de la tabla
    ''' </summary>
    Public Shared ReadOnly Property Style As String
        Get
            Dim stylestr As New StringBuilder
            stylestr.AppendLine("table {border-collapse: collapse; border-spacing: 0;}")
            stylestr.AppendLine("table, th, td {border: .5pt solid black;}")
            stylestr.AppendLine("td {padding:5px;}")
            stylestr.AppendLine($".number{{text-align:right;}}")
            Return stylestr.ToString
        End Get
    End Property

    ''' <summary>
    ''' Estilo del elemento TD
    ''' </summary>
    Friend Shared ReadOnly TdStyle As String = "padding: 5px;border: .5pt solid black;"
    ''' <summary>
    ''' Estilo del elemento TABLE
    ''' </summary>
    Friend Shared ReadOnly TableStyle As String = "border-collapse: collapse; border-spacing: 0;"
    ''' <summary>
    ''' Retorna la imagen de la tabla, dada como código HTML por <see cref="HtmlCode"/>
    ''' </summary>
    Public ReadOnly Property Image As System.Drawing.Image
        Get
            ' Tables of more than 200 rows give Nothing without rendering; Count enumerates Rows
            ' to decide this.
            If Rows.Count > 200 Then Return Nothing
            ' The whole document is rendered, so the width and style rules from HtmlElement shape
            ' the image.
            Return HtmlElement.HtmlToImage
        End Get
    End Property


End Class
