Imports System.Text.RegularExpressions
Imports Sydadex.Sql

''' <summary>
''' A code block of a markdown text, ```name content``` or :::name content::: (CodeMarkdownPattern).
''' When name is one of MarkdownOptions.CodeTemplates (table, chart, chart-png, grid), its content
''' is run as a query (a SELECT, or a CHART / GRID statement; the word may be left out after chart
''' and grid) and the template writes what replaces the block; any other block stays as it is.
''' </summary>
Public Class TemplateMatch

    Public ReadOnly Property Match As Match
    ''' <summary>The first word of the block: the template's name.</summary>
    Public ReadOnly Property Name As String
    ''' <summary>The rest of the block: the query.</summary>
    Public ReadOnly Property Content As String

    Public Sub New(m As Match)
        Me.Match = m
        Dim body = If(m.Groups(2).Success, m.Groups(2).Value, m.Groups(3).Value).TrimStart
        Dim i = 0
        While i < body.Length AndAlso Not Char.IsWhiteSpace(body(i))
            i += 1
        End While
        Me.Name = body.Substring(0, i)
        Me.Content = body.Substring(i).Trim
    End Sub

    ''' <summary>The template of the block's name, or Nothing.</summary>
    Public Function Template(engine As EngineContext) As IMarkdownTemplate
        Dim result As IMarkdownTemplate = Nothing
        If String.IsNullOrEmpty(Name) OrElse engine?.MarkdownOptions?.CodeTemplates Is Nothing Then Return Nothing
        engine.MarkdownOptions.CodeTemplates.TryGetValue(Name, result)
        Return result
    End Function

    ''' <summary>The statement of the content; CHART or GRID is put first when the name asks for it.</summary>
    Public Function Statement() As IStatement
        Dim text = Content
        Dim word = If(Name.StartsWith("chart", StringComparison.OrdinalIgnoreCase), "CHART", If(Name.Equals("grid", StringComparison.OrdinalIgnoreCase), "GRID", Nothing))
        If word IsNot Nothing AndAlso Not Regex.IsMatch(text, "\A\s*" & word & "\b", RegexOptions.IgnoreCase) Then text = word & " " & text
        Return text.ToInstruction
    End Function

    ''' <summary>The chart, grid or rows the content gives, with the block's id.</summary>
    Public Function GetObjectData(engine As EngineContext) As ObjectData
        Dim stm = Statement()
        Dim result As ObjectData
        If TypeOf stm Is ChartStatement Then
            result = New ChartAction(DirectCast(stm, ChartStatement)).GetChart(engine)
        ElseIf TypeOf stm Is GridStatement Then
            result = New GridAction(DirectCast(stm, GridStatement)).GetGrid(engine)
        Else
            Dim table = ExtensionesDeSydadexConsulta.Execute(stm, engine)
            result = New ObjectData With {.Data = table.ToList, .SydadexSql = stm.SydadexSql}
        End If
        result.ObjectId = Match.ObjectId
        result.Content = Content
        Return result
    End Function

    ''' <summary>The text that replaces the block: the template's, or the block itself.</summary>
    Public Shared Function Transform(m As Match, engine As EngineContext) As String
        Dim tm As New TemplateMatch(m)
        Dim t = tm.Template(engine)
        If t Is Nothing Then Return m.Value
        Return t.GetMarkdown(tm.GetObjectData(engine), engine)
    End Function

End Class
