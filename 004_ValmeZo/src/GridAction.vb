' Turns a grid statement or a bare query into a DxGrid that is built when the action runs. The
' constructors gather the optional elements, and Init fills any gaps. Invoke runs the query into
' Table, derives columns from it if none were given, and builds one dictionary per row through the
' two CreateData overloads. SydadexSQL rebuilds the statement text from the same elements, and the
' grid stores that text.
Imports Sydadex.Sql

Public Class GridAction
   Inherits EngineAction

   Public Property Query As IQueryStatement
   Public Property Table As DataTable
   Public Property Columns As IEnumerable(Of GridColumnElement)
   Public Property SearchPanel As SearchPanelElement
   Public Property HeaderFilter As HeaderFilterElement
   Public Property FilterRow As FilterRowElement
   Public Property Appearance As AppearanceElement
   Public Property Grid As DxGrid

   Public Sub New()
      Init()
   End Sub

   Public Sub New(stm As IQueryStatement)
      Me.Query = stm
      Init()
   End Sub

   Public Sub New(stm As GridStatement)
      ' SingleOrDefault throws if a statement holds two elements of the same type, so each of the
      ' four optional elements may appear at most once.
      Dim elements = stm.Elements.EmptyIfNull
      Query = stm.Query
      Columns = elements.OfType(Of GridColumnElement).ToList
      HeaderFilter = elements.OfType(Of HeaderFilterElement).SingleOrDefault
      FilterRow = elements.OfType(Of FilterRowElement).SingleOrDefault
      SearchPanel = elements.OfType(Of SearchPanelElement).SingleOrDefault
      Appearance = elements.OfType(Of AppearanceElement).SingleOrDefault
      Init()
   End Sub

   Sub Init()
      ' An element absent from the statement is created with Visible = False. An element written
      ' in the statement keeps its class default of True unless the statement sets it otherwise.
      If FilterRow Is Nothing Then FilterRow = New FilterRowElement With {.Visible = False}
      If HeaderFilter Is Nothing Then HeaderFilter = New HeaderFilterElement With {.Visible = False}
      If SearchPanel Is Nothing Then SearchPanel = New SearchPanelElement With {.Visible = False}
      If Appearance Is Nothing Then Appearance = New AppearanceElement

      ' If any column explicitly enables header filtering, unset columns become False, so only the
      ' named ones filter. For example, A = True and B = Nothing leaves B = False. If no column is
      ' True, Nothing values stay as they are.
      If AnyColumnHasHeaderFiltering Then
         For Each column In Columns
            If column.AllowHeaderFiltering Is Nothing Then column.AllowHeaderFiltering = False
         Next
      End If
   End Sub

   ReadOnly Property AnyColumnHasHeaderFiltering As Boolean
      Get
         Return Columns.EmptyIfNull.Any(Function(c) c.AllowHeaderFiltering IsNot Nothing AndAlso c.AllowHeaderFiltering.Value)
      End Get
   End Property

   Public Overrides Sub Invoke(engine As EngineContext)
      Table = Query.Execute(engine)
      ' With no columns given, each DataTable column becomes a grid column whose Value is an
      ' expression built from its bracketed name.
      If Columns.IsNullOrEmpty Then Columns = ExtensionesDeDataTable.DataColumns(Table).Select(Function(dc) New GridColumnElement(dc)).ToList
      Grid = New DxGrid With {
        .Data = CreateData(engine).ToList,
        .Columns = Columns.ToList,
        .SydadexSql = SydadexSQL,
         .SearchPanel = SearchPanel,
         .FilterRow = FilterRow,
         .HeaderFilter = HeaderFilter,
         .Appearance = Appearance
      }
      Grid.CalculateFormats()
   End Sub

   ''' <summary>
   ''' Builds one row dictionary. "_Key" holds the row index, each column adds its value under Name,
   ''' and a column with a SortValue adds a second entry under SortName. Dictionary.Add throws on a
   ''' duplicate key, so a column named "_Key" or two columns sharing a Name fail here.
   ''' </summary>
   Function CreateData(key As Integer, row As DataRow, engine As EngineContext) As Dictionary(Of String, Object)
      Dim r As New Dictionary(Of String, Object)
      r.Add("_Key", key)
      For Each c In Columns
         Dim v = c.Value.Evaluate(Of Object)(row, engine)
         r.Add(c.Name, v)
         If c.SortValue IsNot Nothing Then
            v = c.SortValue.Evaluate(Of Object)(row, engine)
            r.Add(c.SortName, v)
         End If
      Next
      Return r
   End Function

   ''' <summary>
   ''' Grid is assigned only in Invoke within this class, so the returned value is whatever Invoke
   ''' left after Execute.
   ''' </summary>
   Function GetGrid(engine As EngineContext) As DxGrid
      Me.Execute(engine)
      Return Grid
   End Function

   ReadOnly Property SydadexSQL As String
      Get
         Dim builder As New Text.StringBuilder
         With builder
            .AppendLine("GRID")
            ' The output order is fixed: Appearance, SearchPanel, HeaderFilter, FilterRow, then
            ' the columns, and finally the query text. Null entries are skipped.
            For Each e As IChartElement In New Object() {Appearance, SearchPanel, HeaderFilter, FilterRow}.SkipNulls.Concat(Columns.SkipNulls)
               .AppendLine(e.SydadexSerialize.EnUnaLinea.Tabulado)
            Next
            .AppendLine(Me.Query.Cast(Of IStatement).SydadexSql)
         End With
         Return builder.ToString
      End Get
   End Property

   ''' <summary>
   ''' Keys count from 0 in DataRows order, so three rows get the keys 0, 1 and 2.
   ''' </summary>
   Iterator Function CreateData(engine As EngineContext) As IEnumerable(Of Dictionary(Of String, Object))
      Dim key = 0
      For Each dr In Me.Table.DataRows
         Yield CreateData(key, dr, engine)
         key += 1
      Next
   End Function
End Class


<SDL("GRID COLUMN")>
Public Class GridColumnElement
   Implements IChartElement

   Public Property Name As String
   Public Property Value As IExpression
   Public Property SortValue As IExpression
   Public Property AllowHeaderFiltering As Boolean?
   Public Property AllowSorting As Boolean?
   Public Property Alignment As String
   Public Property DataType As String
   Public Property Format As String
   Public Property Currency As String
   Public Property SummaryType As String
   Public Property DisplayFormat As String

   Public Sub New()

   End Sub

   ReadOnly Property HasSummary As Boolean
      Get
         Return Not SummaryType.IsNullOrEmpty
      End Get
   End Property

   ReadOnly Property HasSumSummary As Boolean
      Get
         ' A null SummaryType is turned into an empty string first, so the comparison never
         ' receives Nothing.
         Return EmptyIfNull(SummaryType).EsEquivalente(AggregationFunction.Sum.ToString)
      End Get
   End Property

   Public Sub New(dc As DataColumn)
      Name = dc.ColumnName
      Value = dc.ColumnName.Encorcheta.ToExpression
   End Sub

   ReadOnly Property SortName As String
      Get
         ' Nothing when there is no SortValue, which is also when CreateData adds no sort entry.
         Return If(SortValue Is Nothing, Nothing, $"Sort {Name}".NoTranslate)
      End Get
   End Property
End Class

<SDL("SEARCH PANEL")>
Public Class SearchPanelElement
   Implements IChartElement

   Public Sub New()

   End Sub
   Public Property Visible As Boolean = True
   Public Property Text As String = Language.Literals.SearchEllipsis
   Public Property Width As Integer = 240
End Class

<SDL("FILTER ROW")>
Public Class FilterRowElement
   Implements IChartElement

   Public Sub New()

   End Sub

   Public Property Visible As Boolean = True
End Class

<SDL("HEADER FILTER")>
Public Class HeaderFilterElement
   Implements IChartElement

   Public Sub New()

   End Sub

   Public Property Visible As Boolean = True
End Class

<SDL("APPEARANCE")>
Public Class AppearanceElement
   Implements IChartElement
   Public Sub New()

   End Sub
   Public Property AlternateColumns As Boolean = False
   Public Property FocusRow As Boolean = False
   Public Property AllowSorting As Boolean = True
   Public Property MulticolumnSort As Boolean = False
   Public Property ShowColumnLines As Boolean = True
   Public Property ShowRowLines As Boolean = False
   Public Property ShowBorders As Boolean = True
End Class
