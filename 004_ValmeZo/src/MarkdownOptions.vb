' Collects the per-render settings that templates fill in: templates by keyword, script and
' stylesheet references, inline scripts, update code lines, and a bag of data keyed by element id.
Imports Sydadex.Sql
Imports System.Runtime.CompilerServices

Public Class MarkdownOptions

	Property CodeTemplates As New StringDictionary(Of IMarkdownTemplate)
	Property Scripts As New List(Of Uri)
	Property CodeScripts As New List(Of String)
	Property Stylesheets As New List(Of Uri)
	Property Bag As New Dictionary(Of String, Object)
	Property UpdateCode As New List(Of String)
	Public Const PartCode As String = "|||"

	''' <summary>
	''' Registers the built-in templates under the keywords table, chart-png, chart and grid.
	''' </summary>
	Public Sub New()
		Me.CodeTemplates.Add("table", New TableMarkdownTemplate)
		Me.CodeTemplates.Add("chart-png", New QuickChartMarkdownTemplate)
		Me.CodeTemplates.Add("chart", New DevExpressChartMarkdownTemplate)
		Me.CodeTemplates.Add("grid", New DevExpressGridMarkdownTemplate)
	End Sub

	''' <summary>
	''' Adds the references that the grid and chart scripts rely on. jQuery is listed before
	''' dx.all.js, which builds on it, and the locale follows the browser language.
	''' </summary>
	Sub AddDevExpressReferences()

		Me.Stylesheets.Add("https://cdn3.devexpress.com/jslib/22.2.3/css/dx.light.css".ToUri)

		Me.Scripts.Add("https://ajax.googleapis.com/ajax/libs/jquery/3.5.1/jquery.min.js".ToUri)
		Me.Scripts.Add("https://cdn3.devexpress.com/jslib/22.2.3/js/dx.all.js".ToUri)

		Me.CodeScripts.Add("DevExpress.localization.locale(navigator.language);".NoTranslate)

	End Sub

End Class
