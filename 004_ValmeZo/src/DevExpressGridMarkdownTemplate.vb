' Renders a grid object as an empty div carrying the grid's id, and queues the client script and
' the JSON data that fill that div.
Imports Sydadex.Sql

Public Class DevExpressGridMarkdownTemplate
	Inherits DefaultMarkdownTemplate

	Public Overrides Function GetMarkdown(obj As ObjectData, engine As EngineContext) As String

		Dim grid = CType(obj, DxGrid)

		Dim s As String = "$('#*').dxDataGrid(data.*);".NoTranslate

		' Every asterisk becomes the id, so id g1 gives $('#g1').dxDataGrid(data.g1);.
		s = s.Replace("*", grid.Id)

		engine.MarkdownOptions.UpdateCode.Add(s)

		engine.MarkdownOptions.Bag.Add(grid.Id, grid.DevExpressChartJson)

		Dim r = <div><%= "" %></div>
		r.AddAttribute("id", grid.Id)
		Return r.ToString
	End Function
End Class
