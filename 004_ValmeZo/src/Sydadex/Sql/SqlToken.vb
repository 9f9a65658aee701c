Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Word also covers #temp names and $-prefixed names, and Variable covers only @-prefixed ones.
    ''' String covers '...', N'...' and dollar-quoted bodies. BatchSeparator is only a GO that
    ''' stands alone on its line.
    ''' </summary>
    Friend Enum SqlTokenKind
        Word
        QuotedIdentifier
        [String]
        Number
        Variable
        Symbol
        Semicolon
        BatchSeparator
    End Enum

    ''' <summary>
    ''' A word, name, literal or symbol of a script, with its place in the text.
    ''' </summary>
    Friend Class SqlToken
        Public Kind As SqlTokenKind
        Public Text As String
        ''' <summary>
        ''' Start is the offset in the text that was tokenized, and Text is the exact source slice,
        ''' so callers can replace the span Start to End in that same text.
        ''' </summary>
        Public Start As Integer
        Public ReadOnly Property Length As Integer
            Get
                Return Text.Length
            End Get
        End Property
        ''' <summary>
        ''' One past the last character: Start 7 with Text "[a b]" gives End 12.
        ''' </summary>
        Public ReadOnly Property [End] As Integer
            Get
                Return Start + Text.Length
            End Get
        End Property
        ''' <summary>
        ''' Only words are upper-cased, so IsWord ignores case for them, while "[select]" or
        ''' 'select' never counts as the word SELECT.
        ''' </summary>
        Public ReadOnly Property Upper As String
            Get
                Return If(Kind = SqlTokenKind.Word, Text.ToUpperInvariant, Text)
            End Get
        End Property
        ''' <summary>
        ''' Callers must pass the words in upper case, since they are compared exactly against
        ''' Upper.
        ''' </summary>
        Public Function IsWord(ParamArray words As String()) As Boolean
            Return Kind = SqlTokenKind.Word AndAlso words.Contains(Upper)
        End Function
        ''' <summary>
        ''' Pairs such as "&lt;=" are one token, so IsSymbol("&lt;") does not match them.
        ''' </summary>
        Public Function IsSymbol(s As String) As Boolean
            Return Kind = SqlTokenKind.Symbol AndAlso Text = s
        End Function
        ''' <summary>A name part: a plain word or a bracketed/quoted identifier.</summary>
        Public ReadOnly Property IsName As Boolean
            Get
                ' Double-quoted and backtick names count too, but @variables and literals do not.
                Return Kind = SqlTokenKind.Word OrElse Kind = SqlTokenKind.QuotedIdentifier
            End Get
        End Property
        Public Overrides Function ToString() As String
            Return Text
        End Function

        ''' <summary>The tokens of a text, or Nothing for unfinished text (an open string or bracket).</summary>
        Public Shared Function TryTokenize(text As String) As List(Of SqlToken)
            ' Any exception, not only a syntax error, yields Nothing; a Nothing text fails on its
            ' Length and also yields Nothing.
            Try
                Return Tokenize(text)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Splits a script into tokens. Comments are dropped; a line holding only GO becomes a
        ''' batch separator. An unclosed string, bracket or comment is a syntax error.
        ''' </summary>
        Public Shared Function Tokenize(text As String) As List(Of SqlToken)
            ' The branches run in an order that matters: comments come before symbols so "--" is
            ' not two minus signs, N' comes before words so N'x' is one string, and a dollar tag
            ' comes before a $name. Every branch consumes at least one character.
            Dim list As New List(Of SqlToken)
            Dim i = 0
            Dim n = text.Length
            While i < n
                Dim c = text(i)
                If Char.IsWhiteSpace(c) Then
                    i += 1
                ElseIf c = "-"c AndAlso i + 1 < n AndAlso text(i + 1) = "-"c Then
                    ' The line comment stops before the line feed, which the whitespace branch
                    ' then skips; at the end of the text the loop simply ends.
                    While i < n AndAlso text(i) <> vbLf : i += 1 : End While
                ElseIf c = "/"c AndAlso i + 1 < n AndAlso text(i + 1) = "*"c Then
                    Dim e = text.IndexOf("*/", i + 2, StringComparison.Ordinal)
                    If e < 0 Then Throw New Global.Crono.Sql.SyntaxErrorException(ValmeZo.Language.Literals.ThereIsASyntaxError & " /*", New Location(text, i, 2))
                    i = e + 2
                ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso text(i + 1) = "'"c) Then
                    Dim s = i
                    i = If(c = "'"c, i + 1, i + 2)
                    Do
                        If i >= n Then Throw New Global.Crono.Sql.SyntaxErrorException(ValmeZo.Language.Literals.ThereIsASyntaxError & " '", New Location(text, s, 1))
                        If text(i) = "'"c Then
                            ' A doubled quote is an escape, so 'it''s' is one 7-character token.
                            If i + 1 < n AndAlso text(i + 1) = "'"c Then
                                i += 2
                            Else
                                i += 1 : Exit Do
                            End If
                        Else
                            i += 1
                        End If
                    Loop
                    list.Add(New SqlToken With {.Kind = SqlTokenKind.String, .Text = text.Substring(s, i - s), .Start = s})
                ElseIf c = "["c OrElse c = """"c OrElse c = "`"c Then
                    ' A bracket closes with ], while a quote or backtick closes with itself; a
                    ' doubled closer is kept inside, so [a]]b] is one token.
                    Dim close = If(c = "["c, "]"c, c)
                    Dim s = i
                    i += 1
                    Do
                        If i >= n Then Throw New Global.Crono.Sql.SyntaxErrorException(ValmeZo.Language.Literals.ThereIsASyntaxError & " " & c, New Location(text, s, 1))
                        If text(i) = close Then
                            If i + 1 < n AndAlso text(i + 1) = close Then
                                i += 2
                            Else
                                i += 1 : Exit Do
                            End If
                        Else
                            i += 1
                        End If
                    Loop
                    list.Add(New SqlToken With {.Kind = SqlTokenKind.QuotedIdentifier, .Text = text.Substring(s, i - s), .Start = s})
                ElseIf c = "$"c AndAlso DollarTag.IsMatch(text, i) Then
                    ' PostgreSQL's $$ ... $$ and $tag$ ... $tag$: one string, whatever it holds.
                    Dim tag = DollarTag.Match(text, i).Value
                    ' The search for the same tag starts after the opening one, so $$a$$ gives the
                    ' token "$$a$$".
                    Dim e = text.IndexOf(tag, i + tag.Length, StringComparison.Ordinal)
                    If e < 0 Then Throw New Global.Crono.Sql.SyntaxErrorException(ValmeZo.Language.Literals.ThereIsASyntaxError & " " & tag,
                                                                                 New Location(text, i, 1))
                    list.Add(New SqlToken With {.Kind = SqlTokenKind.String, .Text = text.Substring(i, e + tag.Length - i), .Start = i})
                    i = e + tag.Length
                ElseIf c = "@"c OrElse ((c = "#"c OrElse c = "$"c) AndAlso i + 1 < n AndAlso IsWordChar(text(i + 1))) Then
                    Dim s = i
                    i += 1
                    While i < n AndAlso (IsWordChar(text(i)) OrElse text(i) = "@"c OrElse text(i) = "#"c OrElse text(i) = "$"c) : i += 1 : End While
                    list.Add(New SqlToken With {.Kind = If(c = "@"c, SqlTokenKind.Variable, SqlTokenKind.Word), .Text = text.Substring(s, i - s), .Start = s})
                ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(text(i + 1))) Then
                    Dim s = i
                    While i < n AndAlso (Char.IsDigit(text(i)) OrElse text(i) = "."c) : i += 1 : End While
                    ' An exponent needs e followed by a digit or sign: "1e+5" stays one token.
                    If i < n AndAlso (text(i) = "e"c OrElse text(i) = "E"c) AndAlso i + 1 < n AndAlso (Char.IsDigit(text(i + 1)) OrElse text(i + 1) = "-"c OrElse text(i + 1) = "+"c) Then
                        i += 2
                        While i < n AndAlso Char.IsDigit(text(i)) : i += 1 : End While
                    End If
                    list.Add(New SqlToken With {.Kind = SqlTokenKind.Number, .Text = text.Substring(s, i - s), .Start = s})
                ElseIf IsWordChar(c) Then
                    Dim s = i
                    ' A @@PLACEHOLDER inside a name (IX_@@NAME) belongs to the name.
                    While i < n AndAlso (IsWordChar(text(i)) OrElse text(i) = "$"c OrElse text(i) = "#"c OrElse (text(i) = "@"c AndAlso i + 2 < n AndAlso text(i + 1) = "@"c AndAlso IsWordChar(text(i + 2))))
                        i += If(text(i) = "@"c, 2, 1)
                    End While
                    Dim w = text.Substring(s, i - s)
                    ' GO is matched without regard to case; when it is not alone on its line it
                    ' stays a Word.
                    If w.Equals("GO", StringComparison.OrdinalIgnoreCase) AndAlso AloneOnLine(text, s, i) Then
                        list.Add(New SqlToken With {.Kind = SqlTokenKind.BatchSeparator, .Text = w, .Start = s})
                    Else
                        list.Add(New SqlToken With {.Kind = SqlTokenKind.Word, .Text = w, .Start = s})
                    End If
                ElseIf c = ";"c Then
                    list.Add(New SqlToken With {.Kind = SqlTokenKind.Semicolon, .Text = ";", .Start = i})
                    i += 1
                Else
                    ' Only the listed pairs join into one symbol; any other character becomes a
                    ' one-character Symbol.
                    Dim two = If(i + 1 < n, text.Substring(i, 2), "")
                    If {"<>", "!=", "<=", ">=", "!<", "!>", "+=", "-=", "*=", "/=", "||", "&&", "=="}.Contains(two) Then
                        list.Add(New SqlToken With {.Kind = SqlTokenKind.Symbol, .Text = two, .Start = i})
                        i += 2
                    Else
                        list.Add(New SqlToken With {.Kind = SqlTokenKind.Symbol, .Text = c, .Start = i})
                        i += 1
                    End If
                End If
            End While
            Return list
        End Function

        ''' <summary>
        ''' \G anchors the match at the given index, so only a tag starting exactly at i counts,
        ''' e.g. "$$" or "$body$".
        ''' </summary>
        Private Shared ReadOnly DollarTag As New System.Text.RegularExpressions.Regex("\G\$(?:[A-Za-z_]\w*)?\$")

        ''' <summary>
        ''' Char.IsLetterOrDigit accepts Unicode letters and digits, not only ASCII.
        ''' </summary>
        Private Shared Function IsWordChar(c As Char) As Boolean
            Return Char.IsLetterOrDigit(c) OrElse c = "_"c
        End Function

        ''' <summary>
        ''' Before the word, back to the previous line feed, only whitespace may appear. After it,
        ''' up to the next line feed, only whitespace, semicolons or a trailing -- comment are
        ''' allowed. So "  GO; -- end" is true and "GO 5" is false; a CR counts as whitespace.
        ''' </summary>
        Private Shared Function AloneOnLine(text As String, s As Integer, e As Integer) As Boolean
            Dim b = s - 1
            While b >= 0 AndAlso text(b) <> vbLf
                If Not Char.IsWhiteSpace(text(b)) Then Return False
                b -= 1
            End While
            Dim a = e
            While a < text.Length AndAlso text(a) <> vbLf
                If Not Char.IsWhiteSpace(text(a)) AndAlso text(a) <> ";"c Then
                    If text(a) = "-"c AndAlso a + 1 < text.Length AndAlso text(a + 1) = "-"c Then Return True
                    Return False
                End If
                a += 1
            End While
            Return True
        End Function
    End Class
End Namespace
