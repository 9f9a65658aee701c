' Renders a Chart as markdown through two templates that share an abstract base implementing
' IMarkdownTemplate. One returns an img element whose src is the chart's QuickChartUrl. The other
' returns an empty div carrying the chart Id, and it registers a startup script in the engine's
' UpdateCode and the chart JSON in its Bag under that same Id.
Imports Sydadex.Sql
Imports System.Xml.Linq

Public MustInherit Class DefaultMarkdownTemplate
    Implements IMarkdownTemplate

    Public MustOverride Function GetMarkdown(obj As ObjectData, engine As EngineContext) As String Implements IMarkdownTemplate.GetMarkdown


End Class

Public Class QuickChartMarkdownTemplate
    Inherits DefaultMarkdownTemplate


    Public Overrides Function GetMarkdown(obj As ObjectData, engine As EngineContext) As String

        ' DirectCast throws if obj is not a Chart.
        Dim url = DirectCast(obj, Chart).QuickChartUrl
        Dim img As New XElement("img")
        img.AddAttribute("src", url.ToString)
        Return img.ToString
    End Function
End Class

Public Class DevExpressChartMarkdownTemplate
    Inherits DefaultMarkdownTemplate

    Public Overrides Function GetMarkdown(obj As ObjectData, engine As EngineContext) As String
        Dim chartObject = DirectCast(obj, Chart)

        Dim f = NoTranslate("$('#*').dxChart(data.*);")
        ' Both asterisks become the Id. For example, Id "c1" yields "$('#c1').dxChart(data.c1);",
        ' which ties the div id to the Bag key.
        f = f.Replace("*", chartObject.Id)
        If chartObject.IsPie Then
            f = f.Replace("dxChart", "dxPieChart")
        End If
        engine.MarkdownOptions.UpdateCode.Add(f)
        engine.MarkdownOptions.Bag.Add(chartObject.Id, chartObject.DevExpressChartJson)

        Dim div = New XElement("div")
        ' Adding empty text makes XElement write an opening and a closing tag instead of a
        ' self-closing div.
        div.Add("")
        div.AddAttribute("id", chartObject.Id)

        Return div.ToString
    End Function
End Class
