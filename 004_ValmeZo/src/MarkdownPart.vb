' Represents one markdown part: an optional header line starting with "|||" and the markdown
' content below it. The header is parsed as a GRID statement into CONTAINER and ITEM elements. An
' item's div wraps this part's own HTML, while a container's div lays out a CSS grid. ReadElements
' is the single parser, used both to test whether a line is a header and to build the cached
' element list.
Imports Sydadex.Sql
Imports System.Xml.Linq
Imports System.Runtime.CompilerServices
Imports System.Diagnostics
Imports System.Security.Cryptography

Public Class MarkdownPart

	Property Header As String
	Property Content As String
	Property Parent As ContainerElement

	''' <summary>
	''' Parsed from Header once and cached in _Elements. Without a header it returns an empty array
	''' and caches nothing, and EmptyIfNull turns an unparsable header into an empty list.
	''' </summary>
	ReadOnly Property Elements As IEnumerable(Of IChartElement)
		Get
			If Me.Header Is Nothing Then Return { }

			If _Elements Is Nothing Then _Elements = ReadElements(Me.Header).EmptyIfNull.ToList

			Return _Elements
		End Get
	End Property
	Dim _Elements As IEnumerable(Of IChartElement)

	ReadOnly Property IsContainer As Boolean
		Get
			Return Me.ContainerElement IsNot Nothing
		End Get
	End Property

	''' <summary>
	''' SingleOrDefault throws when a header declares more than one CONTAINER, so a header may hold
	''' at most one.
	''' </summary>
	ReadOnly Property ContainerElement As ContainerElement
		Get
			Return Me.Elements.OfType(Of ContainerElement).SingleOrDefault
		End Get
	End Property

	''' <summary>
	''' Only the first ITEM element is used; without one, a bare div is returned so the content is
	''' still wrapped.
	''' </summary>
	Friend ReadOnly Property CreateDivItem As XElement
		Get
			Dim i As ItemElement = Me.Elements.OfType(Of ItemElement).FirstOrDefault
			If i Is Nothing Then Return <div><%= "" %></div>

			Return i.DivItem
		End Get
	End Property

	''' <summary>
	''' When the HTML fails to parse, it is written to the trace output and the original exception
	''' is rethrown. Headerless parts return the HTML elements unwrapped, and the rest get a single
	''' item div around them.
	''' </summary>
	ReadOnly Property XElements As IEnumerable(Of XElement)
		Get
			Dim html As String = Content.MarkDownTransform

			Dim body As IEnumerable(Of XElement)
			Try
				body = html.ToXElements
			Catch ex As Exception
				Trace.WriteLine(html)
				Throw
			End Try

			If Me.Header Is Nothing Then Return body

			Dim r = Me.CreateDivItem
			r.Add(body)
			Return { r }
		End Get
	End Property

	''' <summary>
	''' A valid header is any line for which ReadElements returns a list, even an empty one, so a
	''' bare "|||" counts.
	''' </summary>
	Public Shared Function IsValidMarkdownPartHeader(line As String) As Boolean
		Return MarkdownPart.ReadElements(line) IsNot Nothing
	End Function

	Public Shared Function ReadElements(line As String) As IEnumerable(Of IChartElement)
		Dim GRIDCODE As String = "|||"

		' Nothing means the line is not a header, while an empty list means a header with no
		' elements.
		If line.IsNullOrEmpty Then Return Nothing
		If Not line.StartsWith(GRIDCODE) Then Return Nothing
		' Once whitespace is removed, "|||", "|||\" or "|||/" is a header with no elements, and
		' parsing is skipped.
		If line.TrimAllWhitespace.IsIn(GRIDCODE, GRIDCODE & "\", GRIDCODE & "/") Then Return {}

		' Every "|||" becomes GRID and " SELECT 1;" is appended, so "||| T" parses as "GRID T
		' SELECT 1;". A failed parse returns Nothing, meaning the line is not a header.
		Dim r As GridStatement = NoTranslate($"{line?.Replace(GRIDCODE, "GRID")} SELECT 1;").TrySydadexDeserialize(Of GridStatement)
		If r Is Nothing Then Return Nothing
		Return r.Elements.EmptyIfNull.ToList
	End Function


End Class

<SDL("CONTAINER")>
Public Class ContainerElement
	Implements IChartElement

	Property Id As String
	Property [Class] As String
	Property Style As String

	Property Columns As String
	Property Rows As Integer

	Property GridTemplateColumns As String
	Property GridTemplateRows As String
	Property ColumnGap As String
	Property RowGap As String
	Property Gap As String
	Property BackgroundColor As String

	''' <summary>
	''' GridTemplateColumns wins. Otherwise an integer Columns such as "3" becomes "auto auto auto",
	''' and any other non-empty Columns is used as a literal template.
	''' </summary>
	Private ReadOnly Property ActualGridTemplateColumns As String
		Get
			If Me.GridTemplateColumns IsNot Nothing Then Return Me.GridTemplateColumns
			If Me.Columns.IsIntegerString Then Return "auto".Repeat(Me.Columns.ToInt).JoinSpace
			If Not Me.Columns.IsNullOrEmpty Then Return Me.Columns

			Return Nothing
		End Get
	End Property

	''' <summary>
	''' Rows above zero gives that many auto tracks, e.g. 2 gives "auto auto"; zero or less returns
	''' Nothing.
	''' </summary>
	Private ReadOnly Property ActualGridTemplateRows As String
		Get
			If Me.GridTemplateRows IsNot Nothing Then Return Me.GridTemplateRows
			If Me.Rows > 0 Then Return "auto".Repeat(Me.Rows).JoinSpace

			Return Nothing
		End Get
	End Property

	''' <summary>
	''' Always carries the layout-container class and display:grid, starting from the user's Style
	''' string.
	''' </summary>
	Friend ReadOnly Property DivItem As XElement
		Get
			Dim r As XElement = <div><%= "" %></div>

			r.AddClass("layout-container")

			r.AddClass(Me.Class)

			r.AddAttributeIfNotNull("id", Me.Id)

			Dim s As String

			s = Me.Style

			'*** De contenedor
			s = s.AddCssStyle("display", "grid")
			s = s.AddCssStyle("grid-template-columns", Me.ActualGridTemplateColumns)
			s = s.AddCssStyle("grid-template-rows", Me.ActualGridTemplateRows)
			s = s.AddCssStyle("column-gap", Me.ColumnGap)
			s = s.AddCssStyle("row-gap", Me.RowGap)
			s = s.AddCssStyle("gap", Me.Gap)
			s = s.AddCssStyle("background-color", Me.BackgroundColor)

			r.AddAttribute("style", s)

			Return r
		End Get

	End Property

End Class

''' <summary>
''' Describes the div that wraps one part's HTML, placed in a grid cell through GridColumn and
''' GridRow.
''' </summary>
<SDL("ITEM")>
Public Class ItemElement
	Implements IChartElement

	Public Property Id As String

	Public Property [Class] As String

	Public Property Style As String


	Public Property GridColumn As String

	Public Property GridRow As String


	Public Property BackgroundColor As String


	Public Property MinHeight As String

	Public Property MaxHeight As String

	Public Property MinWidth As String

	Public Property MaxWidth As String

	Public Property Border As String

	Public Property Padding As String

	Friend ReadOnly Property DivItem As XElement
		Get
			Dim r As XElement = <div><%= "" %></div>

			r.AddAttributeIfNotNull("id", Me.Id)
			r.AddAttributeIfNotNull("class", Me.Class)

			Dim s As String
			s = Me.Style

			s = s.AddCssStyle("grid-column", Me.GridColumn)
			s = s.AddCssStyle("grid-row", Me.GridRow)
			s = s.AddCssStyle("background-color", Me.BackgroundColor)

			s = s.AddCssStyle("min-height", Me.MinHeight)
			s = s.AddCssStyle("max-height", Me.MaxHeight)

			s = s.AddCssStyle("min-width", Me.MinWidth)
			s = s.AddCssStyle("max-width", Me.MaxWidth)

			s = s.AddCssStyle("border", Me.Border)
			s = s.AddCssStyle("padding", Me.Padding)

			' NullIfEmpty leaves out the style attribute when no style value was given.
			r.AddAttributeIfNotNull("style", s.NullIfEmpty)

			Return r
		End Get

	End Property

End Class
