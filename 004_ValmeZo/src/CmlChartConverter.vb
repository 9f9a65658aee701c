' Turns a chart element into an HTML div whose script draws the chart with the Google Charts
' JavaScript library. The constructor reads optional attributes into typed expressions and leaves
' each missing one as Nothing. Evaluate picks the chart type, builds the element id and fetches
' the rows. ScriptCode then evaluates the stored expressions against the same engine and writes
' the load and draw calls. The rows come either from the Data expression or from a query built
' from the element and its child items.
Imports Crono.Sql

<Sql.Description("CHART")>
<Obsolete("ESTO SE DEBE BORRAR YA. QUEDA SUPERADO POR CRONO WEB")>
Public Class CmlChartConverter
    Inherits CmlConverter


    ''' <summary>
    ''' Each attribute that is present is parsed by CreateFrom into an expression of the type the
    ''' option needs, such as Double for the gauge bounds and Boolean for IsStacked. A missing
    ''' attribute leaves its property Nothing, and ScriptCode reads Nothing as "omit this option".
    ''' </summary>
    Public Sub New(ByVal element As ICmlElement)
        MyBase.New(element)

        If Me.Element.Attributes.ContainsKey("Data") Then
            Me.Data = DirectCast(GetType(IExpression(Of DataTable)).CreateFrom(Me.Element.Attributes("Data"), Nothing), IExpression(Of DataTable))
        End If

        If Me.Element.Attributes.ContainsKey("Title") Then
            Me.Title = DirectCast(GetType(IExpression(Of String)).CreateFrom(Me.Element.Attributes("Title"), Nothing), IExpression(Of String))
        End If

        If Me.Element.Attributes.ContainsKey("Subtitle") Then
            Me.Subtitle = DirectCast(GetType(IExpression(Of String)).CreateFrom(Me.Element.Attributes("Subtitle"), Nothing), IExpression(Of String))
        End If

        If Me.Element.Attributes.ContainsKey("AxisTitle") Then
            Me.AxisTitle = DirectCast(GetType(IExpression(Of String)).CreateFrom(Me.Element.Attributes("AxisTitle"), Nothing), IExpression(Of String))
        End If

        If Me.Element.Attributes.ContainsKey("VerticalAxisTitle") Then
            Me.VerticalAxisTitle = DirectCast(GetType(IExpression(Of String)).CreateFrom(Me.Element.Attributes("VerticalAxisTitle"), Nothing), IExpression(Of String))
        End If

        If Me.Element.Attributes.ContainsKey("ChartType") Then
            Me.ChartType = DirectCast(GetType(IExpression(Of CronoXmlChartType)).CreateFrom(element.Attributes("ChartType"), Nothing), IExpression(Of CronoXmlChartType))
        End If

        If Me.Element.Attributes.ContainsKey("PieHole") Then
            Me.PieHole = DirectCast(GetType(IExpression(Of Double)).CreateFrom(element.Attributes("PieHole"), Nothing), IExpression(Of Double))
        End If

        If Me.Element.Attributes.ContainsKey("IsStacked") Then
            Me.IsStacked = DirectCast(GetType(IExpression(Of Boolean)).CreateFrom(element.Attributes("IsStacked"), Nothing), IExpression(Of Boolean))
        End If

        If Me.Element.Attributes.ContainsKey("Height") Then
            Me.Height = DirectCast(GetType(IExpression(Of Integer)).CreateFrom(element.Attributes("Height"), Nothing), IExpression(Of Integer))
        End If

        If Me.Element.Attributes.ContainsKey("Width") Then
            Me.Width = DirectCast(GetType(IExpression(Of Integer)).CreateFrom(element.Attributes("Width"), Nothing), IExpression(Of Integer))
        End If

        If Me.Element.Attributes.ContainsKey("LegendPosition") Then
            Me.LegendPosition = DirectCast(GetType(IExpression(Of String)).CreateFrom(element.Attributes("LegendPosition"), Nothing), IExpression(Of String))
        End If

        If Me.Element.Attributes.ContainsKey("YellowFrom") Then
            Me.YellowFrom = DirectCast(GetType(IExpression(Of Double)).CreateFrom(element.Attributes("YellowFrom"), Nothing), IExpression(Of Double))
        End If

        If Me.Element.Attributes.ContainsKey("YellowTo") Then
            Me.YellowTo = DirectCast(GetType(IExpression(Of Double)).CreateFrom(element.Attributes("YellowTo"), Nothing), IExpression(Of Double))
        End If

        If Me.Element.Attributes.ContainsKey("RedFrom") Then
            Me.RedFrom = DirectCast(GetType(IExpression(Of Double)).CreateFrom(element.Attributes("RedFrom"), Nothing), IExpression(Of Double))
        End If

        If Me.Element.Attributes.ContainsKey("RedTo") Then
            Me.RedTo = DirectCast(GetType(IExpression(Of Double)).CreateFrom(element.Attributes("RedTo"), Nothing), IExpression(Of Double))
        End If

    End Sub



    Public Property AxisTitle As IExpression(Of String)
    Public Property VerticalAxisTitle As IExpression(Of String)
    Public Property Title As IExpression(Of String)
    Public Property Subtitle As IExpression(Of String)
    Public Property Data As IExpression(Of DataTable)
    Private RowConverter As CmlTableRowConverter
    Public Property ChartType As IExpression(Of CronoXmlChartType)
    Public Property PieHole As IExpression(Of Double)
    Public Property IsStacked As IExpression(Of Boolean)
    Public Property LegendPosition As IExpression(Of String)
    Public Property Height As IExpression(Of Integer)
    Public Property Width As IExpression(Of Integer)
    Public Property YellowFrom As IExpression(Of Double)
    Public Property YellowTo As IExpression(Of Double)
    Public Property RedFrom As IExpression(Of Double)
    Public Property RedTo As IExpression(Of Double)

    Public Overrides Function Evaluate(engine As EngineContext) As IEnumerable(Of XNode)
        ' With no ChartType attribute the chart falls back to Bars.
        Dim type As CronoXmlChartType = CronoXmlChartType.Bars
        If Me.ChartType IsNot Nothing Then
            type = ChartType.Evaluate(engine)
        End If

        ' The counter value is appended to form the element id, so a value of 3 gives
        ' "columnchart3". The script finds its target div by this id.
        Dim count = engine.CurrentRequest.AddCounter("CmlChartConverter")
        Dim chartId = "columnchart" & count

        Dim divElement = New XElement(XName.Get("div"),
            New XElement(XName.Get("script"))
        )

        ' Single picks the one script child created just above, so its text can be filled in
        ' later.
        Dim scriptElement = divElement.Elements.Single

        divElement.AddAttribute("id", chartId)

        Dim dt = DataTable(engine)

        ' With no data source the script element stays empty, and the div is returned with nothing
        ' drawn in it.
        If dt IsNot Nothing Then
            scriptElement.Value = ScriptCode(type, dt, chartId, engine)
        End If

        Return {divElement}
    End Function

    Public Function ScriptCode(chartType As CronoXmlChartType, dt As DataTable, id As String, engine As EngineContext) As String

        ' root becomes the options object passed to draw. The chart, vAxis, hAxis and legend
        ' dictionaries are nested inside it as child objects.
        Dim root As New Dictionary(Of String, Object)
        Dim chart As New Dictionary(Of String, String)
        Dim vAxis As New Dictionary(Of String, String)
        Dim hAxis As New Dictionary(Of String, String)
        Dim legend As New Dictionary(Of String, String)

        If Me.Height IsNot Nothing Then
            root.Add("height", Me.Height.Evaluate(engine))
        End If

        If Me.Width IsNot Nothing Then
            root.Add("width", Me.Width.Evaluate(engine))
        End If

        If Me.LegendPosition IsNot Nothing Then
            legend.Add("position", Me.LegendPosition.Evaluate(engine))
        End If

        ' The stacked flag is taken only when the IsStacked property was set. Its value comes from
        ' evaluating the element's IsStacked attribute and converting it with CBool.
        Dim stacked As Boolean = Me.IsStacked IsNot Nothing AndAlso CBool(Me.Element.GetAttribute("IsStacked").Evaluate(engine))

        If Me.Title IsNot Nothing Then
            chart.Add("title", Me.Title.Evaluate(engine))
        End If

        If Me.Subtitle IsNot Nothing Then
            chart.Add("subtitle", Me.Subtitle.Evaluate(engine))
        End If

        If Me.AxisTitle IsNot Nothing Then
            hAxis.Add("title", Me.AxisTitle.Evaluate(engine))
        End If

        If Me.VerticalAxisTitle IsNot Nothing Then
            vAxis.Add("title", Me.VerticalAxisTitle.Evaluate(engine))
        End If

        ' "chart" is always added, even when empty. The axis and legend entries below are added
        ' only when they hold a value.
        root.Add("chart", chart)
        Dim packages As New List(Of String) From {"corechart"}
        Dim loadString As String = Nothing

        If hAxis.IsNotEmpty Then
            root.Add("hAxis", hAxis)
        End If

        If vAxis.IsNotEmpty Then
            root.Add("vAxis", vAxis)
        End If

        If legend.IsNotEmpty Then
            root.Add("legend", legend)
        End If

        ' Each branch chooses the JavaScript constructor in loadString and any extra package
        ' beyond corechart. For example, Bars loads the corechart and bar packages and draws with
        ' google.charts.Bar. Areas, Pie and Bubbles add no package and rely on corechart.
        If chartType = CronoXmlChartType.Bars Then
            loadString = "google.charts.Bar"
            packages.Add("bar")
            ' isStacked is stored as the string "true", and only for the bar and area types.
            If stacked Then root.Add("isStacked", "true")
        ElseIf chartType = CronoXmlChartType.HoritzontalBars Then
            loadString = "google.charts.Bar"
            packages.Add("bar")

            root.Add("bars", "horizontal")

            If stacked Then root.Add("isStacked", "true")

        ElseIf chartType = CronoXmlChartType.Lines Then
            loadString = "google.charts.Line"
            packages.Add("line")
        ElseIf chartType = CronoXmlChartType.CurvedLines Then
            packages.Add("line")
            loadString = "google.visualization.LineChart"
            root.Add("curveType", "function")
        ElseIf chartType = CronoXmlChartType.Areas Then
            loadString = "google.visualization.AreaChart"
            If stacked Then root.Add("isStacked", "true")
        ElseIf chartType = CronoXmlChartType.Pie Then
            ' For Pie the title is also placed at the root of the options, in addition to
            ' chart.title set above.
            If Me.Title IsNot Nothing Then
                root.Add("title", Me.Title.Evaluate(engine))
            End If

            If Me.PieHole IsNot Nothing Then
                root.Add("pieHole", Me.PieHole.Evaluate(engine))
            End If

            loadString = "google.visualization.PieChart"

        ElseIf chartType = CronoXmlChartType.Points Then
            packages.Add("scatter")
            loadString = "google.charts.Scatter"


        ElseIf chartType = CronoXmlChartType.Bubbles Then
            loadString = "google.visualization.BubbleChart"
        ElseIf chartType = CronoXmlChartType.Gauges Then
            loadString = "google.visualization.Gauge"
            packages.Add("gauge")

            ' Each gauge color bound is added only when its attribute was given, so a missing
            ' bound is left to the library default.
            If Me.YellowFrom IsNot Nothing Then
                root.Add("yellowFrom", Me.YellowFrom.Evaluate(engine))
            End If
            If Me.YellowTo IsNot Nothing Then
                root.Add("yellowTo", Me.YellowTo.Evaluate(engine))
            End If
            If Me.RedFrom IsNot Nothing Then
                root.Add("redFrom", Me.RedFrom.Evaluate(engine))
            End If
            If Me.RedTo IsNot Nothing Then
                root.Add("redTo", Me.RedTo.Evaluate(engine))
            End If

        End If

        Dim dataTableJson As String
        ' The rows are serialized as an array so that google.visualization.arrayToDataTable can
        ' read them in the generated script.
        dataTableJson = dt.ToJsonArray

        Dim policeJs = root.JsonSerialize

        ' loadString is assigned only inside the branches above. A chart type that matches none of
        ' them leaves it Nothing, and this Contains call then throws.
        Dim newPackage As Boolean = loadString.Contains(".charts.")
        Dim build As New Text.StringBuilder

        ' Doubled braces in the interpolated string produce literal JavaScript braces. The package
        ' names are quoted, comma-joined and bracketed into the packages list.
        build.AppendLine($"google.charts.load('current', {{packages: {packages.Select(Function(p) p.EntrecomillaSimple).JoinComma.AddBrackets}}});")

        ' The draw runs inside setOnLoadCallback, so the chart is built only after the requested
        ' packages have loaded. It targets the div by its id and passes the serialized rows and
        ' the options object.
        build.AppendLine($"google.charts.setOnLoadCallback(function(){{new {loadString}(document.getElementById('{id}')).draw(google.visualization.arrayToDataTable(" & vbCrLf & $"{dataTableJson}), {policeJs})}});")


        Dim a = build.ToString.Tabulado.Tabulado

        Return a
    End Function

    ''' <summary>
    ''' A Data expression takes priority. Otherwise, when an engine is present and the element
    ''' qualifies as a query element, a query is built from the element and its child items and run
    ''' against the first catalog. In every other case the result is Nothing.
    ''' </summary>
    Private Function DataTable(engine As EngineContext) As DataTable
        ' The null-conditional leaves currentCatalog as Nothing when no engine is given; the query
        ' branch below is then skipped.
        Dim currentCatalog = engine?.FirstCatalog
        If Me.Data IsNot Nothing Then
            Return Me.Data.Evaluate(engine)
        ElseIf engine IsNot Nothing AndAlso QueryElement.IsQueryElement(Me.Element) Then

            Dim newQuery = (New QueryElement(Me.Element, DirectCast(Me.Element, IContainer(Of ICmlElement)).Items, currentCatalog))
            Dim dtCopy As DataTable
            dtCopy = DirectCast(newQuery.SydadexSqlSelect(engine).ToExpression(currentCatalog).Evaluate(engine), DataTable)

            ' Columns marked not visible are removed by their alias, so they never reach the JSON
            ' rows or become chart series. This relies on the alias matching a column name in the
            ' query result.
            For Each c In newQuery.Columns
                If Not c.IsVisible Then
                    Dim col = dtCopy.Columns(c.Alias)
                    dtCopy.Columns.Remove(col)
                End If
            Next
            Return dtCopy

        Else
            Return Nothing
        End If
    End Function


    ''' <summary>
    ''' Yields one table column element per DataColumn, in column order, produced lazily as the
    ''' caller enumerates.
    ''' </summary>
    Private Shared Iterator Function GetColumnsFromDataTable(dt As DataTable) As IEnumerable(Of ICmlElement)
        For Each dc As DataColumn In dt.Columns
            Yield CmlElement.NewTableColumn(dc)
        Next
    End Function

End Class
