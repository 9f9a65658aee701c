' Turns a CHART statement into a Chart object: the constructor picks the header, legend, axes,
' argument and series out of the statement, Init fills in defaults from the query's dimension and
' measure columns, and Invoke runs the query and builds the chart from its rows. Each result row
' becomes a dictionary keyed by the argument and series names, which CreateData evaluates per row.
' Init must run before the rest of Invoke, because the defaults it sets (names, series, catalog)
' are read by Create and CreateData. CronoSQL writes the elements back out as statement text.
Imports Crono.Sql

<Sql.SDL("CHART")>
<Sql.Category("Ejecución")>
Public Class ChartAction
    Inherits EngineAction

    ''' <summary>
    ''' Query is cast to ICronoConsulta in Init, so it must implement that interface as well as
    ''' IQueryStatement.
    ''' </summary>
    Property Query As Sql.IQueryStatement

    Property Header As ChartHeaderElement
    Property Legend As ChartLegendElement
    Property XAxis As ChartXAxisElement
    Property YAxis As ChartYAxisElement
    Property XSecondaryAxis As ChartXAxisElement
    Property YSecondaryAxis As ChartYAxisElement
    Property Argument As ChartArgumentElement
    Property Series As List(Of ChartSerieElement)

    ' Read from a job's SDL: CHART (QUERY 'SELECT ...').
    Public Sub New()
    End Sub

    Sub New(stm As ChartStatement)
        Me.Query = stm.Query

        Dim el = stm.Elements.EmptyIfNull

        ' SingleOrDefault throws if the statement holds more than one element of that type.
        ' The X and Y axes use FirstOrDefault and Skip(1), so two are accepted.
        Me.Header = el.OfType(Of ChartHeaderElement).SingleOrDefault
        Me.Legend = el.OfType(Of ChartLegendElement).SingleOrDefault
        Me.XAxis = el.OfType(Of ChartXAxisElement).FirstOrDefault
        Me.XSecondaryAxis = el.OfType(Of ChartXAxisElement).Skip(1).FirstOrDefault
        Me.YAxis = el.OfType(Of ChartYAxisElement).FirstOrDefault
        Me.YSecondaryAxis = el.OfType(Of ChartYAxisElement).Skip(1).FirstOrDefault

        ' Axis elements start with IsPrimary True, and only the second Y axis is switched off
        ' here.
        If YSecondaryAxis IsNot Nothing Then
            YSecondaryAxis.IsPrimary = False
        End If

        Me.Argument = el.OfType(Of ChartArgumentElement).SingleOrDefault
        ' Series follow statement order, and there is an empty list when there are none; Init then
        ' derives them from the measure columns.
        Me.Series = el.OfType(Of ChartSerieElement).ToList
    End Sub

    Property Table As DataTable
    Property Chart As Chart

    Public Overrides Sub Invoke(engine As EngineContext)
        Me.Init(engine)

        Me.Table = ExtensionesDeSydadexConsulta.Execute(Me.Query, engine)

        ' First throws if Init left no series, e.g. a query with no measure columns and no SERIE
        ' elements. The first series' subtype drives every axis and the chart's SerieSubtype.
        Dim stype = Me.Series.First.Type
        ' One stacked series marks the whole chart as stacked, which changes how other series get
        ' their Stack in ChartSerieElement.Create.
        Dim chartIsStacked = Me.Series.Any(Function(s) s.Type.IsStacked)
        Dim chartIsFullStacked = Me.Series.Any(Function(s) s.Type.IsFullStacked)

        Dim newChart = New Chart
        newChart.SydadexSql = Me.CronoSQL

        newChart.Header = Me.Header?.Create
        newChart.Legend = Me.Legend?.Create
        newChart.XAxis = Me.XAxis?.Create(stype)
        newChart.YAxis = Me.YAxis?.Create(stype)
        newChart.YSecondaryAxis = Me.YSecondaryAxis?.Create(stype)
        newChart.XSecondaryAxis = Me.XSecondaryAxis?.Create(stype)
        newChart.Argument = Me.Argument?.Create(Me.Table, engine)
        newChart.Series = Me.Series.Select(Function(s) s.Create(Me.Table, chartIsStacked, engine)).ToList
        ' ToList forces the lazy iterator now, while Table holds this run's result.
        newChart.Data = Me.CreateData(engine).ToList
        newChart.SerieSubtype = stype

        Me.Chart = newChart
    End Sub

    Sub Init(engine As EngineContext)
        Dim cronoConsulta = Me.Query.Cast(Of Sql.ICronoConsulta)

        ' Catalog queries need the catalog resolved by equivalent name before execution; a name
        ' with no match throws CatalogNotFoundException.
        If cronoConsulta.IsCatalogQuery And engine?.Catalogs IsNot Nothing Then
            Dim cat = engine?.Catalogs.Where(Function(c) c.Name.EsEquivalente(cronoConsulta.CatalogName)).FirstOrDefault

            If cat Is Nothing Then Throw New CatalogNotFoundException(cronoConsulta.CatalogName)

            cronoConsulta.Catalog = cat
        End If

        If Me.Header Is Nothing Then Me.Header = New ChartHeaderElement

        ' With no ARGUMENT element, the first dimension column becomes the argument; an explicit
        ' argument without a name is named after its expression's text.
        If Me.Argument Is Nothing AndAlso Not cronoConsulta.DimensionsColumns.IsEmpty Then
            Me.Argument = New ChartArgumentElement(cronoConsulta.DimensionsColumns.First)
        ElseIf Me.Argument IsNot Nothing AndAlso Me.Argument.Name Is Nothing Then
            Me.Argument.Name = Me.Argument.Value?.CronoSql
        End If

        ' A legend with no position gets RightTop here, so the TopRight fallback in
        ' ChartLegendElement.Create only applies if Init did not run.
        If Me.Legend IsNot Nothing AndAlso Me.Legend.Position Is Nothing Then
            Me.Legend.Position = ItemFullPosition.RightTop
        End If

        ' With no SERIE elements, each measure column becomes a bar series named by its alias.
        If Me.Series.IsNullOrEmpty Then
            Me.Series = cronoConsulta.MeasureColumns.Select(Function(col) New ChartSerieElement(col)).ToList
        End If

        ' Unnamed series take their expression text as name, because CreateData uses names as
        ' dictionary keys.
        For Each s In Me.Series.EmptyIfNull
            If s.Name Is Nothing Then
                s.Name = s.Value?.CronoSql
            End If
        Next
    End Sub

    Function CreateData(row As DataRow, engine As EngineContext) As Dictionary(Of String, Object)
        Dim dic As New Dictionary(Of String, Object)

        ' Dictionary.Add throws on a null or repeated key. The argument name, when there is an
        ' argument, and all series names must be set and distinct, e.g. an argument and a series
        ' both named "Total" fail on the first row.
        If Me.Argument IsNot Nothing Then dic.Add(Me.Argument.Name, Me.Argument.Value.Evaluate(Of Object)(row, engine))

        For Each s In Me.Series
            dic.Add(s.Name, s.Value.Evaluate(Of Object)(row, engine))
        Next

        Return dic
    End Function

    ''' <summary>
    ''' Chart is only assigned inside Invoke, so the result depends on Execute having led to Invoke
    ''' on this instance.
    ''' </summary>
    Public Function GetChart(engine As EngineContext) As Chart
        Me.Execute(engine)

        Return Me.Chart
    End Function

    Public ReadOnly Property CronoSQL As String
        Get
            Dim sb As New Text.StringBuilder
            sb.AppendLine("CHART")

            ' Elements serialize in this order, nulls skipped, each flattened to one tabbed line;
            ' series follow, then the query text.
            Dim els As Object() = {Me.Header, Me.Legend, Me.Argument, Me.XAxis, Me.YAxis, Me.YSecondaryAxis}

            For Each el As IChartElement In els.SkipNulls.Concat(Me.Series.SkipNulls)
                sb.AppendLine(el.CronoSerialize.EnUnaLinea.Tabulado)
            Next

            sb.AppendLine(Me.Query.Cast(Of IStatement).CronoSql)

            Return sb.ToString
        End Get
    End Property

    ''' <summary>
    ''' Yields one dictionary per row of Table, so Table must be set first.
    ''' </summary>
    Iterator Function CreateData(engine As EngineContext) As IEnumerable(Of Dictionary(Of String, Object))
        For Each row In Me.Table.DataRows
            Yield Me.CreateData(row, engine)
        Next
    End Function
End Class

<Sql.SDL("HEADER")>
Public Class ChartHeaderElement
    Implements IChartElement

    Property Title As String
    Property Subtitle As String

    Property FontSize As Integer?

    Friend Function Create() As ChartHeader
        Return New ChartHeader With {
            .Title = Me.Title,
            .Subtitle = Me.Subtitle,
            .FontSize = Me.FontSize
        }
    End Function
End Class

<Sql.SDL("LEGEND")>
Public Class ChartLegendElement
    Implements IChartElement

    Property Visible As Boolean = True
    Property Position As ItemFullPosition?

    ''' <summary>
    ''' The position falls back to TopRight when unset.
    ''' </summary>
    Friend Function Create() As ChartLegend
        Return New ChartLegend With {
            .FullPosition = Me.Position.IfIsNull(New ItemFullPosition?(ItemFullPosition.TopRight)).Value,
            .Visible = Me.Visible
        }
    End Function
End Class

<Sql.SDL("X AXIS")>
Public Class ChartXAxisElement
    Inherits ChartAxisElement
    Implements IChartElement

End Class

<Sql.SDL("Y AXIS")>
Public Class ChartYAxisElement
    Inherits ChartAxisElement
    Implements IChartElement

End Class

Public MustInherit Class ChartAxisElement

    Property Name As String
    Property Visible As Boolean = True
    Property GridVisible As Boolean = True
    ''' <summary>
    ''' Friend so that only ChartAction can mark an axis as secondary; it is not read from the
    ''' statement.
    ''' </summary>
    Friend IsPrimary As Boolean = True

    Property BegintAtZero As Boolean?
    Property Max As Double?
    Property Min As Double?
    Property [Step] As Double?

    Friend Function Create(subType As ChartSerieSubtype) As ChartAxis
        Return New ChartAxis With {
            .Name = Me.Name,
            .Visible = Me.Visible,
            .GridVisible = Me.GridVisible,
            .IsPrimary = Me.IsPrimary,
            .Min = Me.Min,
            .Max = Me.Max,
            .Step = Me.Step,
            .BegintAtZero = Me.BegintAtZero,
            .Subtype = subType
        }
    End Function
End Class

<Sql.SDL("ARGUMENT")>
Public Class ChartArgumentElement
    Implements IChartElement

    Property Name As String
    Property Value As Sql.IExpression

    Public Sub New()
        'Nothing to do
    End Sub

    ''' <summary>
    ''' Builds the value as an identifier expression on the column alias, so evaluating it against a
    ''' result row reads that column.
    ''' </summary>
    Public Sub New(col As ICronoColumn)
        Me.Name = col.Alias
        Me.Value = col.Alias.ToIdentifier.FullName.ToExpression(Nothing)
    End Sub

    Public Function Create(dt As DataTable, engine As EngineContext) As ChartArgument
        Return New ChartArgument() With {
            .Name = Me.Name
        }
    End Function
End Class

<Sql.SDL("SERIE")>
Public Class ChartSerieElement
    Implements IChartElement
    Property Name As String
    Property Type As ChartSerieSubtype
    Property Value As Sql.IExpression
    Property SecondaryAxis As Boolean
    Property Stack As String

    Public Sub New()
        'Nothing to do
    End Sub

    Public Sub New(col As ICronoColumn)
        Me.Type = ChartSerieSubtype.Bar
        Me.Name = col.Alias
        Me.Value = col.Alias.ToIdentifier.FullName.ToExpression(Nothing)
    End Sub

    Public Function Create(dt As DataTable, isChartStacked As Boolean, engine As EngineContext) As ChartSerie
        Dim ser = New ChartSerie With {
            .Name = Me.Name,
            .Subtype = Me.Type,
            .SecondaryAxis = Me.SecondaryAxis,
            .Stack = Me.Stack
        }

        ' On a stacked chart, a series that has no explicit stack and is not itself stacked gets
        ' its own name as stack. For example, with series A stacked and B a bar, B.Stack becomes
        ' "B", so B stands alone.
        If ser.Stack Is Nothing AndAlso isChartStacked AndAlso
            Not ser.Subtype.IsStacked Then ser.Stack = ser.Name

        Return ser
    End Function
End Class
