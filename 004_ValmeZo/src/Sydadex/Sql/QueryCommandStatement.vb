Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' GRID / CHART / CSV [options] SELECT ...: shows or writes the rows of its query. Its T-SQL
    ''' is the query's.
    ''' </summary>
    Public MustInherit Class QueryCommandStatement
        Inherits ScriptNode
        Implements IQueryStatement

        ''' <summary>The text between the command word and the SELECT.</summary>
        Public Property OptionsText As String

        ''' <summary>
        ''' The option elements (GRID COLUMN ..., SEARCH PANEL ..., CHART LEGEND ...): the options
        ''' text cut where the SDL keyword of an element type begins, each piece read as SDL.
        ''' </summary>
        Public Property Elements As List(Of Object)
            Get
                ' The elements are read from OptionsText on the first get and kept; later changes
                ' to OptionsText are not read again unless Elements is first set to Nothing.
                If _Elements Is Nothing Then _Elements = ReadElements()
                Return _Elements
            End Get
            Set(value As List(Of Object))
                ' Setting the list replaces the cached one, so ReadElements is not run for this
                ' instance.
                _Elements = value
            End Set
        End Property
        Private _Elements As List(Of Object)

        ''' <summary>
        ''' Shared by every instance and filled on the first call, from the assemblies loaded at
        ''' that moment; assemblies loaded later add no keywords.
        ''' </summary>
        Private Shared _ElementKeywords As List(Of String())

        ''' <summary>The SDL keywords of the element types (IChartElement), longest first.</summary>
        Private Shared Function ElementKeywords() As List(Of String())
            If _ElementKeywords Is Nothing Then
                Dim names As New List(Of String())
                For Each asm In AppDomain.CurrentDomain.GetAssemblies()
                    Dim types As IEnumerable(Of Type)
                    ' An assembly whose types cannot all be loaded still gives the types that did
                    ' load, through the exception's Types array with its Nothing entries dropped.
                    Try
                        types = asm.GetTypes()
                    Catch ex As Reflection.ReflectionTypeLoadException
                        types = ex.Types.Where(Function(x) x IsNot Nothing)
                    End Try
                    For Each t In types.Where(Function(x) x.IsClass AndAlso Not x.IsAbstract AndAlso GetType(IChartElement).IsAssignableFrom(x))
                        ' Inherited:=False reads only an SDL attribute declared on the class
                        ' itself, not on a base class.
                        Dim a = CType(Attribute.GetCustomAttribute(t, GetType(SDLAttribute), False), SDLAttribute)
                        ' Each keyword is kept as its upper-case words, so "grid column" becomes
                        ' {"GRID", "COLUMN"} and is matched token by token.
                        If a IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(a.Name) Then names.Add(a.Name.ToUpperInvariant.Split({" "c}, StringSplitOptions.RemoveEmptyEntries))
                    Next
                Next
                ' Sorted by word count, the keywords with the most words first.
                _ElementKeywords = names.OrderByDescending(Function(k) k.Length).ToList
            End If
            Return _ElementKeywords
        End Function

        Private Function ReadElements() As List(Of Object)
            Dim result As New List(Of Object)
            If String.IsNullOrWhiteSpace(OptionsText) Then Return result
            Dim tokens = SqlToken.Tokenize(OptionsText)
            Dim starts As New List(Of Integer)
            ' Parentheses are counted so that only tokens at depth 0 can start an element; a
            ' keyword inside a bracketed value stays part of the element around it.
            Dim depth = 0
            For i = 0 To tokens.Count - 1
                If tokens(i).IsSymbol("(") Then depth += 1
                If tokens(i).IsSymbol(")") Then depth -= 1
                If depth <> 0 Then Continue For
                Dim at = i
                ' A keyword matches at i when each of its words equals the token at the same
                ' distance from i and all of them fit before the end; the start recorded is the
                ' character offset of token i.
                If ElementKeywords.Any(Function(k) at + k.Length <= tokens.Count AndAlso Enumerable.Range(0, k.Length).All(Function(j) tokens(at + j).IsWord(k(j)))) Then starts.Add(tokens(i).Start)
            Next
            ' No keyword means no elements; when there is one, any text before the first keyword
            ' belongs to no piece and is dropped.
            If starts.Count = 0 Then Return result
            ' The text length is added as a last boundary, so the final piece runs to the end of
            ' the options.
            starts.Add(OptionsText.Length)
            For i = 0 To starts.Count - 2
                ' Each piece runs from one keyword start to the next, is trimmed and read as SDL;
                ' a piece that reads as Nothing is left out.
                Dim piece = OptionsText.Substring(starts(i), starts(i + 1) - starts(i)).Trim
                Dim element = piece.SydadexDeserialize()
                If element IsNot Nothing Then result.Add(element)
            Next
            Return result
        End Function

        Public ReadOnly Property Query As IQueryStatement Implements IQueryStatement.Query
            Get
                ' Nothing when no SelectStm child exists.
                Return Children.OfType(Of SelectStm).FirstOrDefault
            End Get
        End Property

        Public Overrides Function Transpile(context As Object) As IEnumerable(Of String)
            ' First throws when there is no SelectStm child; ScriptParser.ParseQueryCommand always
            ' adds the query as a child.
            Return Children.OfType(Of SelectStm).First.Transpile(context)
        End Function

        ''' <summary>The options as words: quoted texts unquoted.</summary>
        Protected Function OptionWords() As List(Of String)
            ' A Nothing OptionsText gives an empty list; each token's text goes through
            ' ScriptParser.Unquote, so 'Sales' gives Sales and [Total] is unbracketed.
            Return SqlToken.Tokenize(If(OptionsText, String.Empty)).Select(Function(t) ScriptParser.Unquote(t.Text)).ToList
        End Function
    End Class
End Namespace
