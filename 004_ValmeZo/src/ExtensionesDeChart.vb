' Turns a Chart model into two JSON chart configurations: one for the chart-image service at
' BaseUri and one with argumentAxis, valueAxis, commonSeriesSettings and dataSource sections. Each
' builder fills nested Dictionary(Of String, Object) trees from the chart's series, axes, header
' and legend, then serializes the tree and parses it back into a JsonElement. Series rendering is
' decided from ChartSerieSubtype: SerieType classifies a subtype by its enum name, and DxType and
' QuickChartSerieType turn it into each format's type string. QuickChartUrl depends on
' QuickChartJson, which reads series values through chart.GetSerieValues.
Imports System.Runtime.CompilerServices
Imports System.Text.Json
Imports Crono.Sql

Public Module ExtensionesDeChart
   ''' <summary>
   ''' Root address of the chart-image service; QuickChartUrl appends the "chart" path to it.
   ''' </summary>
   Private BaseUri As Uri = "https://quickchart.io/".ToUri

   ''' <summary>
   ''' The whole configuration travels in the "c" query parameter as JSON text collapsed by
   ''' EnUnaLinea, so a long series list gives a long URL.
   ''' </summary>
   <Extension()> Public Function QuickChartUrl(chart As Chart) As Uri
      Return BaseUri.CombineUrl("chart").AddQuery("c", chart.QuickChartJson.JsonSerialize.EnUnaLinea)
   End Function

   ''' <summary>
   ''' The chart needs at least one series, because the top-level type comes from Series.First and
   ''' First throws on an empty sequence. Labels come from the argument column, and each series
   ''' becomes one dataset whose data is read through GetSerieValues under the series name.
   ''' </summary>
   <Extension()> Public Function QuickChartJson(chart As Chart) As JsonElement
      Dim options, title, legend, scales, data, dataSet As Dictionary(Of String, Object)
      Dim json = New Dictionary(Of String, Object)
      json.Add("type", chart.Series.First.SubType.QuickChartSerieType)
      data = json.AddDictionary("data")

      Dim labels = chart.GetSerieValues(chart.Argument.Name)
      data.Add("labels", labels)
      Dim datasets = data.AddListOfDictionaries("datasets")
      For Each serie In chart.Series
         dataSet = New Dictionary(Of String, Object) From {
            {"type", serie.SubType.QuickChartSerieType},
            {"label", serie.Name},
            {"data", chart.GetSerieValues(serie.Name)}
         }
         ' Area subtypes also count as Line here, so "fill" tells area from plain line, and
         ' splines get curved segments through lineTension.
         If serie.Type = ChartSerieType.Line Then
            dataSet.Add("fill", serie.IsAreaSerie)
            If serie.IsSpline Then dataSet.Add("lineTension", 0.25)
         End If

         ' yAxisID is written only with two or more measure axes; with one axis, datasets fall
         ' back to the single default axis.
         If chart.MeasureAxis.EmptyIfNull.Count > 1 Then
            dataSet.Add("yAxisID", serie.AxisId)
         End If
         If chart.IsStacked Then dataSet.Add("stack", serie.Stack)

         datasets.Add(dataSet)
      Next

      options = json.AddDictionary("options")
      ' The title block is written only for a non-empty title, and the null-conditional lets a
      ' missing Header skip it.
      If Not (chart.Header?.Title).IsNullOrEmpty Then
         title = options.AddDictionary("title")
         title.Add("display", True)
         title.Add("text", chart.Header?.Title)
         If chart.Header.FontSize IsNot Nothing Then title.Add("fontSize", chart.Header.FontSize)
      End If

      If chart.Legend IsNot Nothing Then
         legend = options.AddDictionary("legend")
         legend.Add("position", chart.Legend.Position.ToString.ToLower())
         ' Center is left out, so only a non-centred alignment produces an "align" key.
         If chart.Legend.AlignmentPosition <> ItemPositionAlignment.Center Then legend.Add("align", chart.Legend.AlignmentPosition.ToString.ToLower())
         legend.Add("display", chart.Legend.Visible)
      End If
      scales = options.AddDictionary("scales")
      If chart.IsStacked Then
         ' This assigns new axes to the chart object passed in, so a stacked chart leaves this
         ' method with XAxis and YAxis set.
         If chart.XAxis Is Nothing Then chart.XAxis = New ChartAxis
         If chart.YAxis Is Nothing Then chart.YAxis = New ChartAxis
      End If
      If chart.ArgumentAxis IsNot Nothing Then
         ' A horizontal chart swaps scale keys: the argument axis goes under "yAxes" and the
         ' measure axes under "xAxes".
         Dim scaleName = If(chart.IsHorizontal, "yAxes", "xAxes")
         Dim axis = New Dictionary(Of String, Object)
         scales.Add(scaleName, {axis}.ToList)
         axis.Add("display", chart.ArgumentAxis.Visible)
         If chart.IsStacked Then axis.Add("stacked", True)

         If chart.ArgumentAxis.Name IsNot Nothing Then
            Dim scaleLabel As Dictionary(Of String, Object) = axis.AddDictionary("scaleLabel")
            scaleLabel.Add("display", True)
            scaleLabel.Add("labelString", chart.ArgumentAxis.Name)
         End If
         Dim gridLines As Dictionary(Of String, Object) = axis.AddDictionary("gridLines")
         gridLines.Add("display", chart.ArgumentAxis.GridVisible)
      End If
      For Each axis In chart.MeasureAxis
         Dim scaleName = If(chart.IsHorizontal, "xAxes", "yAxes")
         ' The list is created only when the argument axis did not already use this key, and each
         ' later axis is appended to it.
         If Not scales.ContainsKey(scaleName) Then scales.AddListOfDictionaries(scaleName)

         Dim axes As List(Of Dictionary(Of String, Object)) = scales(scaleName)
         Dim dicAxis = New Dictionary(Of String, Object)
         axes.Add(dicAxis)
         dicAxis.Add("display", axis.Visible)
         dicAxis.Add("id", axis.Id)
         dicAxis.Add("type", "linear")

         ' A primary axis is drawn on the left and every other axis on the right.
         dicAxis.Add("position", If(axis.IsPrimary, "left", "right"))
         If chart.IsStacked Then
            dicAxis.Add("stacked", True)
         End If
         If axis.Name IsNot Nothing Then
            Dim scaleLabel As Dictionary(Of String, Object) = dicAxis.AddDictionary("scaleLabel")
            scaleLabel.Add("display", True)
            scaleLabel.Add("labelString", axis.Name)
         End If

         Dim gridLines As Dictionary(Of String, Object) = dicAxis.AddDictionary("gridLines")
         gridLines.Add("display", axis.GridVisible)

         Dim ticks As Dictionary(Of String, Object) = dicAxis.AddDictionary("ticks")
         ' min and beginAtZero exclude each other: with an explicit Min, ShowZero is ignored.
         If axis.Min.HasValue Then
            ticks.Add("min", axis.Min)
         Else
            ticks.Add("beginAtZero", axis.ShowZero)
         End If
         If axis.Max.HasValue Then ticks.Add("max", axis.Max)
         If axis.Step.HasValue Then ticks.Add("stepSize", axis.Step)
      Next

      ' The dictionary tree is serialized to text and parsed back, giving a JsonElement.
      Return json.JsonSerialize.ToJsonElement
   End Function

   ''' <summary>
   ''' The order of the tests matters because they match on the lower-cased enum name. Any name
   ''' containing "bar" is Bar, so StackedHorizontalBar gives Bar. Area names give Line, so
   ''' SplineArea is a Line, and the fill flag tells it apart. Any other name is parsed as a
   ''' ChartSerieType member, falling back to Bar when parsing fails.
   ''' </summary>
   <Extension> Public Function SerieType(subtype As ChartSerieSubtype) As ChartSerieType
      If subtype.ToString.ToLower.Contains("bar") Then
         Return ChartSerieType.Bar
      ElseIf subtype.ToString.ToLower.Contains("area") Then
         Return ChartSerieType.Line
      ElseIf subtype.ToString.ToLower.Contains("line") Then
         Return ChartSerieType.Line
      ElseIf subtype = ChartSerieSubtype.Donut Then
         Return ChartSerieType.Pie
      ElseIf subtype = ChartSerieSubtype.Bubble Then
         Return ChartSerieType.PointsXY
      Else
         Return subtype.ToString.ToEnum(GetType(ChartSerieType), ChartSerieType.Bar)
      End If
   End Function


   <Extension> Public Function IsPie(subtype As ChartSerieSubtype) As Boolean
      Return SerieType(subtype) = ChartSerieType.Pie
   End Function

   <Extension> Public Function IsArea(subtype As ChartSerieSubtype) As Boolean
      ' The "Area" test is case-sensitive and applies only to subtypes that SerieType classifies
      ' as Line.
      Return SerieType(subtype) = ChartSerieType.Line AndAlso subtype.ToString.Contains(ChartSerieSubtype.Area.ToString)
   End Function

   <Extension> Public Function IsStacked(subtype As ChartSerieSubtype) As Boolean
      ' "Stack" also matches full-stacked names, so FullStackedBar is both IsStacked and
      ' IsFullStacked.
      Return SerieType(subtype).IsIn(ChartSerieType.Line, ChartSerieType.Bar) AndAlso subtype.ToString.Contains("Stack")
   End Function

   <Extension> Public Function IsFullStacked(subtype As ChartSerieSubtype) As Boolean
      Return SerieType(subtype).IsIn(ChartSerieType.Line, ChartSerieType.Bar) AndAlso subtype.ToString.ToLower.Contains("FullStack".ToLower)
   End Function

   ''' <summary>
   ''' Unlike the other checks, this one does not look at SerieType; only the name decides.
   ''' </summary>
   <Extension> Public Function IsHoritontal(subtype As ChartSerieSubtype) As Boolean
      Return subtype.ToString.Contains("Horizontal")
   End Function
   <Extension> Public Function IsSpline(subtype As ChartSerieSubtype) As Boolean
      Return SerieType(subtype) = ChartSerieType.Line AndAlso subtype.ToString.Contains("Spline")
   End Function

   ''' <summary>
   ''' Argument values are matched by the column named after chart.Argument, and each series by a
   ''' column named after the series, so chart.Data must hold columns with those names. Non-primary
   ''' value axes are named by their Id, and secondary series point at that name through "axis".
   ''' </summary>
   <Extension> Public Function DevExpressChartJson(chart As Chart) As JsonElement
      Dim data = New Dictionary(Of String, Object)
      If chart.Header IsNot Nothing Then
         Dim title As Dictionary(Of String, Object) = data.AddDictionary("title")
         title.AddIfNotNull("text", chart.Header.Title)
         If chart.Header.Subtitle IsNot Nothing Then
            title.AddDictionary("subtitle").Add("text", chart.Header.Subtitle)
         End If
      End If

      Dim tooltip As Dictionary(Of String, Object) = data.AddDictionary("tooltip")
      tooltip.Add("enabled", True)
      tooltip.Add("location", "edge")
      Dim baseAxisY = data.AddDictionary("argumentAxis")
      baseAxisY.Add("type", "discrete")

      If chart.ArgumentAxis IsNot Nothing Then
         baseAxisY.AddDictionary("label").Add("visible", chart.ArgumentAxis.Visible)
         baseAxisY.AddDictionary("grid").Add("visible", chart.ArgumentAxis.GridVisible)
         ' Tick visibility follows GridVisible, not Visible, both here and on the value axes.
         baseAxisY.AddDictionary("tick").Add("visible", chart.ArgumentAxis.GridVisible)
         baseAxisY.Add("visible", chart.ArgumentAxis.Visible)
         If chart.ArgumentAxis.Name IsNot Nothing Then baseAxisY.AddDictionary("title").Add("text", chart.ArgumentAxis.Name)
      End If

      Dim baseAxisX As List(Of Dictionary(Of String, Object)) = data.AddListOfDictionaries("valueAxis")
      For Each pane In chart.MeasureAxis
         Dim values = New Dictionary(Of String, Object)
         ' The primary axis stays unnamed, so series without an "axis" key attach to it.
         If Not pane.IsPrimary Then
            values.Add("name", pane.Id)
            values.Add("position", "right")
         End If
         values.AddDictionary("label").Add("visible", pane.Visible)
         values.AddDictionary("grid").Add("visible", pane.GridVisible)
         values.AddDictionary("tick").Add("visible", pane.GridVisible)
         If pane.Step IsNot Nothing Then values.Add("tickInterval", pane.Step.Value)
         ' visualRange is added only when at least one bound exists, and each bound is written
         ' only when it has a value.
         If pane.Min IsNot Nothing Or pane.Max IsNot Nothing Then
            Dim visualRange = values.AddDictionary("visualRange")
            If pane.Min IsNot Nothing Then visualRange.Add("startValue", pane.Min.Value)
            If pane.Max IsNot Nothing Then visualRange.Add("endValue", pane.Max.Value)
         End If
         values.Add("visible", pane.Visible)
         values.Add("showZero", pane.ShowZero)
         If pane.Name IsNot Nothing Then values.AddDictionary("title").Add("text", pane.Name)
         baseAxisX.Add(values)
      Next

      Dim commonSeriesSettings As Dictionary(Of String, Object) = data.AddDictionary("commonSeriesSettings")
      commonSeriesSettings.Add("argumentField", chart.Argument.Name)
      ' For stacked charts the shared type comes from the chart-level subtype, so stacked series
      ' can omit their own type.
      If chart.IsStacked Then commonSeriesSettings.Add("type", chart.SerieSubtype.DxType)
      If chart.IsHorizontal Then
         data.Add("rotated", True)
      End If

      If chart.Legend IsNot Nothing Then
         Dim legend As Dictionary(Of String, Object) = data.AddDictionary("legend")
         ' A hidden legend gets only visible = false; the alignment keys are written only while it
         ' is shown.
         If Not chart.Legend.Visible Then
            legend.Add("visible", chart.Legend.Visible)
         Else
            Dim position As ItemFullPosition = chart.Legend.FullPosition
            legend.Add("verticalAlignment", position.VerticalPosition.ToString.ToLower)
            legend.Add("horizontalAlignment", position.HorizontalPosition.ToString.ToLower)
            ' When IsVerticalPosition holds for the legend position, entries are laid out in a
            ' horizontal row.
            If IsVerticalPosition(position.Position) Then
               legend.Add("orientation", "horizontal")
            End If
         End If
      End If
      Dim series As List(Of Dictionary(Of String, Object)) = data.AddListOfDictionaries("series")
      For Each serie In chart.Series
         Dim values = New Dictionary(Of String, Object) From {
         {"valueField", serie.Name},
         {"name", serie.Name}
         }
         If serie.SecondaryAxis Then values.Add("axis", chart.SecondaryMeasureAxis?.Id)
         ' A series on the secondary axis never joins a stack and always gets an explicit type,
         ' even in a stacked chart.
         If chart.IsStacked And Not serie.SecondaryAxis Then
            values.Add("stack", serie.Stack)
         Else
            values.Add("type", serie.SubType.DxType)
         End If
         If chart.IsPie Then
            Dim label As Dictionary(Of String, Object) = values.AddDictionary("label")
            label.Add("visible", True)
            Dim connector As Dictionary(Of String, Object) = label.AddDictionary("connector")
            connector.Add("visible", True)
            connector.Add("width", 1)
         End If
         series.Add(values)
      Next
      ' The data rows go into the configuration as they are, under dataSource.
      data.Add("dataSource", chart.Data)
      Return data.JsonSerialize.ToJsonElement
   End Function

   ''' <summary>
   ''' Subtypes in the table map directly; for example StackedHorizontalBar gives "stackedBar", and
   ''' the horizontal direction comes from "rotated". Any other subtype uses the
   ''' DescriptionAttribute of its SerieType. The table is rebuilt on every call.
   ''' </summary>
   <Extension> Private Function DxType(subtype As ChartSerieSubtype) As String
      Dim dxDict = New Dictionary(Of ChartSerieSubtype, String) From {
         {ChartSerieSubtype.StackedBar, "stackedBar"},
         {ChartSerieSubtype.StackedHorizontalBar, "stackedBar"},
         {ChartSerieSubtype.FullStackedHorizontalBar, "fullstackedBar"},
         {ChartSerieSubtype.FullStackedBar, "fullstackedBar"},
         {ChartSerieSubtype.Spline, "spline"},
         {ChartSerieSubtype.Area, "area"},
         {ChartSerieSubtype.SplineArea, "splinearea"},
         {ChartSerieSubtype.FullStackedArea, "fullstackedarea"},
         {ChartSerieSubtype.StackedSplineArea, "stackedsplinearea"},
         {ChartSerieSubtype.StackedArea, "stackedarea"},
         {ChartSerieSubtype.FullStackedSplineArea, "fullstackedsplinearea"},
         {ChartSerieSubtype.Donut, "doughnut"}
      }
      DxType = If(dxDict.ContainsKey(subtype), dxDict(subtype), subtype.SerieType.DescriptionAttribute)
   End Function

   ''' <summary>
   ''' Only the two horizontal bar subtypes get "horizontalBar". FullStackedHorizontalBar, for
   ''' example, falls through to the description of SerieType, which is Bar.
   ''' </summary>
   <Extension> Private Function QuickChartSerieType(subtype As ChartSerieSubtype) As String
      If subtype = ChartSerieSubtype.HorizontalBar Then
         Return "horizontalBar"
      ElseIf subtype = ChartSerieSubtype.StackedHorizontalBar Then
         Return "horizontalBar"
      Else
         Return subtype.SerieType.DescriptionAttribute
      End If
   End Function

End Module
