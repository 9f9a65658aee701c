Imports ValmeZo
Imports System.Runtime.CompilerServices
Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Texts read as expressions and names of the language.
    ''' </summary>
    Partial Public Module ExtensionesDeString

        ''' <summary>The expression the text holds; a syntax error throws SyntaxErrorException.</summary>
        <Extension>
        Public Function ToExpression(sydadexSql As String, Optional catalog As ICatalog = Nothing) As IExpression
            Dim n = ExpressionParser.Parse(sydadexSql)
            n.Catalog = catalog
            Return n
        End Function

        ''' <summary>
        ''' The typed expression of a text: for String the text itself, for the other types the
        ''' expression the text holds.
        ''' </summary>
        <Extension>
        Public Function ToExpression(Of T)(text As String) As IExpression(Of T)
            If GetType(T) Is GetType(String) Then Return New ExpressionOf(Of T)(ExpressionNode.FromValue(text))
            Return New ExpressionOf(Of T)(text)
        End Function

        ''' <summary>Constant expressions of plain values.</summary>
        <Extension>
        Public Function ToExpression(value As Long) As IExpression
            Return ExpressionNode.FromValue(value)
        End Function

        <Extension>
        Public Function ToExpression(value As Integer) As IExpression
            Return ExpressionNode.FromValue(value)
        End Function

        <Extension>
        Public Function ToExpression(value As Double) As IExpression
            Return ExpressionNode.FromValue(value)
        End Function

        <Extension>
        Public Function ToExpression(value As Decimal) As IExpression
            Return ExpressionNode.FromValue(value)
        End Function

        <Extension>
        Public Function ToExpression(value As Boolean) As IExpression
            Return ExpressionNode.FromValue(value)
        End Function

        <Extension>
        Public Function ToExpression(value As Date) As IExpression
            Return ExpressionNode.FromValue(value)
        End Function

        <Extension>
        Public Function TryToExpression(sydadexSql As String, Optional catalog As ICatalog = Nothing) As IExpression
            If sydadexSql Is Nothing Then Return Nothing
            Try
                Return sydadexSql.ToExpression(catalog)
            Catch ex As SyntaxErrorException
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' A text with {expression} or {expression:format} holes as the expression that writes
        ''' it: CONCAT of the plain pieces and of each hole's value (FORMAT(value, 'format') when a
        ''' format is given); {{ and }} are plain braces. "Hola {name}" gives CONCAT('Hola ', name).
        ''' </summary>
        <Extension>
        Public Function ToStringInterpolationExpression(text As String) As IExpression
            Dim args As New List(Of ExpressionNode)
            Dim literal As New System.Text.StringBuilder
            Dim i = 0
            text = If(text, String.Empty)
            While i < text.Length
                Dim c = text(i)
                If (c = "{"c OrElse c = "}"c) AndAlso i + 1 < text.Length AndAlso text(i + 1) = c Then
                    literal.Append(c) : i += 2
                ElseIf c = "{"c Then
                    Dim close = HoleEnd(text, i + 1)
                    If close < 0 Then Throw New Global.Crono.Sql.SyntaxErrorException($"{ValmeZo.Language.Literals.ThereIsASyntaxError} {text}")
                    If literal.Length > 0 Then args.Add(ExpressionNode.FromValue(literal.ToString)) : literal.Clear()
                    Dim hole = text.Substring(i + 1, close - i - 1)
                    Dim colon = FormatColon(hole)
                    If colon < 0 Then
                        args.Add(ExpressionParser.Parse(hole))
                    Else
                        args.Add(New ExpressionNode With {.Kind = ExpressionNode.NodeKind.Function, .Op = "FORMAT",
                                 .Args = New List(Of ExpressionNode) From {ExpressionParser.Parse(hole.Substring(0, colon)), ExpressionNode.FromValue(hole.Substring(colon + 1))}})
                    End If
                    i = close + 1
                Else
                    literal.Append(c) : i += 1
                End If
            End While
            If literal.Length > 0 OrElse args.Count = 0 Then args.Add(ExpressionNode.FromValue(literal.ToString))
            If args.Count = 1 AndAlso args(0).Kind = ExpressionNode.NodeKind.Constant Then Return args(0)
            ' CONCAT takes two values at least.
            If args.Count = 1 Then args.Insert(0, ExpressionNode.FromValue(String.Empty))
            Return New ExpressionNode With {.Kind = ExpressionNode.NodeKind.Function, .Op = "CONCAT", .Args = args}
        End Function

        ''' <summary>The closing brace of a hole (quoted texts and nested braces skipped), or -1.</summary>
        Private Function HoleEnd(text As String, from As Integer) As Integer
            Dim depth = 0
            Dim quote As Char = Nothing
            For j = from To text.Length - 1
                Dim c = text(j)
                If quote <> Nothing Then
                    If c = quote Then quote = Nothing
                ElseIf c = "'"c OrElse c = """"c Then
                    quote = c
                ElseIf c = "{"c Then
                    depth += 1
                ElseIf c = "}"c Then
                    If depth = 0 Then Return j
                    depth -= 1
                End If
            Next
            Return -1
        End Function

        ''' <summary>The colon that starts the format of a hole (outside quotes and brackets), or -1.</summary>
        Private Function FormatColon(hole As String) As Integer
            Dim depth = 0
            Dim quote As Char = Nothing
            For j = 0 To hole.Length - 1
                Dim c = hole(j)
                If quote <> Nothing Then
                    If c = quote Then quote = Nothing
                ElseIf c = "'"c OrElse c = """"c Then
                    quote = c
                ElseIf c = "("c OrElse c = "["c Then
                    depth += 1
                ElseIf c = ")"c OrElse c = "]"c Then
                    depth -= 1
                ElseIf c = ":"c AndAlso depth = 0 Then
                    Return j
                End If
            Next
            Return -1
        End Function

        ''' <summary>True when the text has an {expression} hole (see ToStringInterpolationExpression).</summary>
        <Extension>
        Public Function SeemsStringInterpolation(text As String) As Boolean
            Return text IsNot Nothing AndAlso System.Text.RegularExpressions.Regex.IsMatch(text.Replace("{{", String.Empty).Replace("}}", String.Empty), "\{[^{}]+\}")
        End Function

        ''' <summary>
        ''' The SydadexSql condition that finds the values, one equality per key joined by AND:
        ''' [Id] = 3 AND [Name] = 'Ana' AND [Date] IS NULL.
        ''' </summary>
        <Extension>
        Public Function ToSydadexSqlPredicate(values As StringDictionary(Of Object)) As String
            If values Is Nothing Then Return String.Empty
            Return String.Join(" AND ", values.Select(
                Function(kv)
                    If kv.Value Is Nothing OrElse TypeOf kv.Value Is DBNull Then Return $"{Identifier.Bracket(kv.Key)} IS NULL"
                    Return $"{Identifier.Bracket(kv.Key)} = {ExpressionNode.FromValue(kv.Value).SydadexSql}"
                End Function))
        End Function

        ''' <summary>The multipart name the text holds: "a.[b c]" gives [a].[b c].</summary>
        <Extension>
        Public Function ToIdentifier(text As String) As IIdentifier
            If String.IsNullOrWhiteSpace(text) Then Return Nothing
            Return Identifier.Parse(text)
        End Function

        ''' <summary>
        ''' The variables of a zipped parameter text (the SDL of a dictionary, zipped: what CML
        ''' links carry in their "p" parameter).
        ''' </summary>
        <Extension>
        Public Function UnzipToExpressionDictionary(zipped As String) As ExpressionDictionary
            Dim dic As New ExpressionDictionary
            If String.IsNullOrEmpty(zipped) Then Return dic
            Dim values = TryCast(zipped.UnZip.SydadexDeserialize(), IDictionary)
            If values IsNot Nothing Then
                For Each k In values.Keys
                    dic(CStr(k)) = ExtensionesDeIExpression.AsExpression(values(k))
                Next
            End If
            Return dic
        End Function

        ''' <summary>Variables written as name=value pairs separated by ";" or new lines.</summary>
        <Extension>
        Public Function ToExpressionDictionary(text As String) As ExpressionDictionary
            Dim dic As New ExpressionDictionary
            If String.IsNullOrWhiteSpace(text) Then Return dic
            For Each line In text.Split({";"c, ChrW(10), ChrW(13)}, StringSplitOptions.RemoveEmptyEntries)
                Dim i = line.IndexOf("="c)
                If i <= 0 Then Continue For
                Dim key = Identifier.Unbracket(line.Substring(0, i).Trim)
                Dim valueText = line.Substring(i + 1).Trim
                dic(key) = If(valueText.TryToExpression, ExpressionNode.FromValue(valueText))
            Next
            Return dic
        End Function

        ''' <summary>One variable per column of the row, named after the column.</summary>
        <Extension>
        Public Function ToExpressionDictionary(row As DataRow) As ExpressionDictionary
            Dim dic As New ExpressionDictionary
            If row Is Nothing Then Return dic
            For Each c As DataColumn In row.Table.Columns
                dic(c.ColumnName) = ExpressionNode.FromValue(If(row.RowState = DataRowState.Detached AndAlso row.IsNull(c), Nothing, row(c)))
            Next
            Return dic
        End Function

    End Module
End Namespace
