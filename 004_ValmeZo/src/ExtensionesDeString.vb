' Gathers string extension methods used across the program: text normalization and casing,
' wildcard and bracket-aware identifier matching, SydadexSql encoding and parsing, HTTP response
' and URL helpers, YAML and JSON headers, file paths, and markdown-to-HTML rendering. The markdown
' path starts in BodyMarkdownTransform or NiceMarkdownTransform, which make sure
' engine.MarkdownOptions exists. It then runs AddMarkdownTransform, which clears the options' Bag
' and UpdateCode, expands ::: and ``` blocks through ApplyMarkdownTemplates, splits the text with
' MarkdownParts and appends the resulting elements. EncodeValue and DecodeExpression form a pair
' that depend on the same IsConfusingString test. PatternDic is the only mutable module state, a
' cache shared by every caller of InferPattern.
Imports System.Collections.Specialized
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Mail
Imports System.Runtime.CompilerServices
Imports System.Text.Json
Imports System.Text.RegularExpressions
Imports Sydadex.Sql
Imports Microsoft.AspNetCore.Http


Public Module ExtensionesDeString
    ''' <summary>
    ''' The two alternatives capture text between ::: fences or between triple-backtick fences.
    ''' ApplyMarkdownTemplates and GetObjectData both use it with RegexOptions.Singleline, so a
    ''' block can span lines. The lazy .*? stops at the nearest closing fence, so two blocks in one
    ''' document stay separate matches.
    ''' </summary>
    Public Const CodeMarkdownPattern As String = "(:::(.*?):::|```(.*?)```)"
    ''' <summary>
    ''' Comma-separated hexadecimal values and dash ranges read by CharsHexRange. RemoveInvalidSQS
    ''' keeps only characters inside these ranges. A bare value is a range from itself to itself.
    ''' </summary>
    Public Const SqsValidChars As String = "9, A, D, 20-D7FF, E000-FFFD"
    ''' <summary>
    ''' Cache for InferPattern keyed by the pattern text, so each distinct pattern is scanned once
    ''' and later calls return the stored result.
    ''' </summary>
    Private ReadOnly PatternDic As New ConcurrentDic(Of String, String)

    ''' <summary>
    ''' Uses the current culture for the accent-correction step of the overload below.
    ''' </summary>
    Public Function NormalizarLiteral(s As String) As String
        Return NormalizarLiteral(s, CultureInfo.CurrentCulture)
    End Function

    <Extension>
    Public Function NormalizarLiteral(s As String, language As CultureInfo) As String
        Return s.Trim("@"c).
            SepararPorMayuscula().
            SepararPorGuionesYEspacios().
            ToLowerInvariant().
            CorregirPorLemario(language).
            ToUpperFirstLetter()
    End Function


    ''' <summary>
    ''' Nothing or an empty name gives the current culture. A name that CultureInfo.GetCultureInfo
    ''' rejects also falls back to the current culture through [Try] instead of throwing.
    ''' </summary>
    <Extension>
    Public Function ToCultureInfo(language As String) As CultureInfo
        Return If(language.IsNullOrEmpty(), CultureInfo.CurrentCulture, [Try](Function() CultureInfo.GetCultureInfo(language), CultureInfo.CurrentCulture))
    End Function


    ''' <summary>
    ''' Only underscores and dots become spaces; hyphens are untouched, and consecutive separators
    ''' give consecutive spaces that are not collapsed.
    ''' </summary>
    <Extension>
    Public Function SepararPorGuionesYEspacios(s As String) As String
        Return s.Replace("_", " ").
            Replace(".", " ")
    End Function

    ''' <summary>
    ''' Arregla tildes y ñ's
    ''' </summary>
    ''' <param name="s"></param>
    ''' <returns></returns>
    <Extension>
    Public Function CorregirPorLemario(s As String, language As CultureInfo) As String
        ' Splitting on single spaces means a double space yields an empty word, which still goes
        ' through AcentuarSiToca and is rejoined, so the original spacing survives.
        Dim partes = s.Split(" ")
        Return String.Join(" ", partes.Select(Function(parte) language.AcentuarSiToca(parte)))
    End Function

    ''' <summary>
    ''' Inserts a space after a lower-case letter followed by an upper-case letter or digit, after
    ''' an upper-case letter that starts a new capitalized word, and after a digit followed by a
    ''' letter. Examples: "XMLParser" becomes "XML Parser", and "Cliente2Nombre" becomes "Cliente 2
    ''' Nombre". A run of capitals stays together until the last one, which begins the next word.
    ''' </summary>
    <Extension>
    Public Function SepararPorMayuscula(s As String) As String
        Return Regex.Replace(s, "([a-z](?=[A-Z0-9])|[A-Z](?=[A-Z][a-z])|[0-9](?=[a-zA-Z]))", "$1 ")
    End Function

    ''' <summary>
    ''' Puts a space before every upper-case character, so acronyms are split letter by letter, and
    ''' the final replace rejoins only the sequence " A P I". Example: "GetAPIKey" is built as " Get
    ''' A P I Key" before TrimAllWhitespace, and the replace turns its " A P I" into " API".
    ''' </summary>
    Public Function UndoCamelCase(text As String) As String
        Dim result = New System.Text.StringBuilder
        For Each c In text
            If IsUpperCase(c) Then
                result.Append(" ")
            End If
            result.Append(c)
        Next
        Return result.ToString.TrimAllWhitespace.Replace(" A P I", " API")
    End Function


    'Extension de string que verifica si el parámetro 1 termina con el parámetro 2, en cuyo caso lo extrae de la cadena.
    <System.Runtime.CompilerServices.Extension()>
    Public Function TrimFinal(ByVal text As String, ByVal sufix As String) As String
        ' String.EndsWith(String) is culture-sensitive here. On a match, Left is asked for Length
        ' minus the suffix length characters. Example: "Clientes.vb" with ".vb" gives "Clientes",
        ' and an empty suffix matches and returns the text whole.
        If (text.EndsWith(sufix)) Then
            Return text.Left(text.Length - sufix.Length)
        Else
            Return text
        End If
    End Function

    ''' <summary>
    ''' Compares the full names through the string overload, so the same last-parts rule applies.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function IsTableNameEquivalent(tableName1 As IIdentifier, tableName2 As IIdentifier)
        Return IsTableNameEquivalent(tableName1.FullName(), tableName2.FullName())
    End Function

    ''' <summary>
    ''' Names are split by DividePorPuntosConsiderandoCorchetes and compared from the last part
    ''' backwards, upper-cased invariantly, over only as many parts as the shorter name has. So
    ''' "dbo.Clientes" and "Ventas.dbo.CLIENTES" are equivalent (CLIENTES, then DBO), and "Clientes"
    ''' matches any name whose last part is Clientes, whatever its schema. If either argument is
    ''' Nothing, the result is Nothing rather than True or False.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function IsTableNameEquivalent(tableName1 As String, tableName2 As String)

        If (tableName1 Is Nothing OrElse tableName2 Is Nothing) Then
            Return Nothing
        End If

        Dim part1 As List(Of String) = tableName1.DividePorPuntosConsiderandoCorchetes().ToList()
        Dim part2 As List(Of String) = tableName2.DividePorPuntosConsiderandoCorchetes().ToList()

        Dim minpartsNumber As Integer = If(part1.Count > part2.Count, part2.Count, part1.Count)

        For i = 1 To minpartsNumber
            If Not part1.ElementAt(part1.Count - i).ToUpperInvariant().Equals(part2.ElementAt(part2.Count - i).ToUpperInvariant()) Then
                Return False
            End If
        Next
        Return True
    End Function


    ''' <summary>
    ''' "^\[.*?\]" removes only a bracketed prefix at the very start, up to its first ']'; a
    ''' following space stays. Example: "[02] Ventas" becomes " Ventas". Nothing becomes an empty
    ''' string through EmptyIfNull.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function QuitarNomenclaturaDeOrden(s As String) As String
        Return Regex.Replace(s.EmptyIfNull, "^\[.*?\]", String.Empty)
    End Function

    ''' <summary>
    ''' Returns everything after the first occurrence of the separator and keeps any later ones:
    ''' "title: a:b" with ":" gives " a:b". Without the separator, the single piece is skipped and
    ''' the result is empty.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function SplitInTwo(line As String, separador As String) As String
        Return line.Split(separador).Skip(1).Join(separador)
    End Function


    ''' <summary>
    ''' Upper-cases only the character at index 0 with Char.ToUpper in the current culture and
    ''' leaves the rest as written; an empty string stays empty.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ToUpperFirstLetter(cadena As String) As String

        Return New String(cadena.
                          Select(Function(c, i) If(i = 0, Char.ToUpper(c), c)).
                          ToArray())

    End Function

    ''' <summary>
    ''' Double spaces are collapsed first. TextInfo.ToTitleCase then capitalizes each word in the
    ''' current culture and leaves words written entirely in capitals unchanged, so "hola  MUNDO"
    ''' becomes "Hola MUNDO".
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ToTitleCase(text As String) As String
        text = RemoveDoubleSpaces(text)
        Return CultureInfo.CurrentCulture.TextInfo.ToTitleCase(text)
    End Function

    ''' <summary>
    ''' Flattens the text to one line with EnUnaLinea and collapses spaces, so splitting on single
    ''' spaces yields no empty words from runs of spaces.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension>
    Public Function Words(text As String) As IEnumerable(Of String)
        Return RemoveDoubleSpaces(text.EnUnaLinea).Split(" ")
    End Function


    ''' <summary>
    ''' Basándose en un formato, desprocesa una cadena para obtener los valores incrustados en ella
    ''' </summary>
    ''' <param name="data"></param>
    ''' <param name="format"></param>
    ''' <returns>Si no encuentra ninguna variable o la plantilla no se corresponde con el formato,
    ''' devuelve un array vacío</returns>
    ''' <remarks></remarks>
    <Extension>
    Public Function UnFormat(data As String, format As String, Optional isFullStringPattern As Boolean = True) As String()

        ' The format is escaped so it matches literally. Regex.Escape's "\{" is turned back into
        ' "{" so the "{n}" placeholders survive for the loop below; Regex.Escape does not escape
        ' "}".
        Dim esc As String = Regex.Escape(format).Replace("\{", "{").TrimStart("^"c)
        ' For full-string matching the pattern is anchored with "^" and "$". An escaped literal
        ' "\$" at the end is kept and gets its own anchor after it; otherwise trailing "$"
        ' characters are dropped before the anchor is added.
        If (isFullStringPattern) Then
            esc = "^" & esc
            If (esc.EndsWith("\$")) Then
                esc = esc & "$"
            Else
                esc = esc.TrimEnd("$"c) & "$"
            End If
        End If

        ' Placeholders are replaced in order, {0}, {1} and so on, with named groups group0, group1
        ' and so on. Numbering stops at the first missing index, so a format with {1} but no {0}
        ' produces no groups. Each group is a greedy ".*", so with "{0} {1}" and "a b c" the first
        ' group takes "a b" and the second takes "c".
        Dim arguments As Integer = 0
        Do
            Dim argumentName = String.Format("{{{0}}}", arguments)
            If (Not esc.Contains(argumentName)) Then Exit Do
            esc = esc.Replace(argumentName, String.Format("(?'group{0}'.*)", arguments))
            arguments += 1
        Loop

        Dim regOptions As RegexOptions = RegexOptions.None
        Dim m As Match = New Regex(esc, regOptions).Match(data)
        ' When the regex does not match, the returned Match reports a group count that differs
        ' from the placeholder count, so data that does not fit gives an empty array. With no
        ' placeholders the array is empty either way. Example: format "Hola {0}, tienes {1}" with
        ' data "Hola Ana, tienes 3" returns {"Ana", "3"}.
        If (arguments <> m.Groups.Count - 1) Then Return {}

        Dim output(arguments - 1) As String

        For i = 0 To arguments - 1
            output(i) = m.Groups(String.Format("group{0}", i)).Value
        Next

        Return output


    End Function


    ''' <summary>
    ''' Transforma un string con SydadexSql en una consulta Sydadex
    ''' </summary>
    ''' <param name="sydadexSql"></param>
    ''' <returns></returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ToSydadexConsulta(sydadexSql As String) As ISydadexConsulta
        ' CType throws InvalidCastException when the parsed instruction is not an
        ' ISydadexConsulta, so only query text converts; ExecuteQuery relies on this.
        Return CType(sydadexSql.ToInstruction(), ISydadexConsulta)
    End Function

    ''' <summary>
    ''' Transforma un texto en un mensaje devuelto en un API
    ''' </summary>
    ''' <param name="txt"></param>
    ''' <param name="status"></param>
    ''' <returns></returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ToJsonTextResponse(txt As String, Optional status As HttpStatusCode = HttpStatusCode.Accepted) As HttpResponseMessage
        ' The status defaults to 202 Accepted, not 200. The body is UTF-8 text labelled with the
        ' JSON media type by ToStringContent.
        Return New HttpResponseMessage With {
            .Content = txt.ToStringContent(MimeType.ApplicationJson, System.Text.Encoding.UTF8),
            .StatusCode = status
            }
    End Function

    ''' <summary>
    ''' Transforma un texto en un mensaje devuelto en un API
    ''' </summary>
    ''' <param name="txt"></param>
    ''' <param name="status"></param>
    ''' <returns></returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ToTextResponse(txt As String, Optional status As HttpStatusCode = HttpStatusCode.Accepted) As HttpResponseMessage
        ' The status also defaults to 202 Accepted here, unlike the ToHttpResponseMessage
        ' overloads, which default to 200 OK.
        Return New HttpResponseMessage With {
            .Content = txt.ToStringContent(MimeType.TextPlain, System.Text.Encoding.UTF8),
            .StatusCode = status
            }
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ToXmlResponseMessage(xml As String, Optional encoding As System.Text.Encoding = Nothing) As System.Net.Http.HttpResponseMessage
        ' The status is left at the HttpResponseMessage default, 200 OK. When encoding is Nothing,
        ' StringContent writes the text as UTF-8. The media type string is the description
        ' attribute of MimeType.SydadexXml.
        Dim r As New System.Net.Http.HttpResponseMessage

        Dim content As System.Net.Http.StringContent
        content = New System.Net.Http.StringContent(xml, encoding, MimeType.SydadexXml.DescriptionAttribute())
        r.Content = content
        Return r
    End Function

    <Extension()>
    Public Function SoloLetrasSinAcentos(s As String) As String
        ' The text is lower-cased and stripped of accents first, then only characters from the
        ' list below are kept. Digits, spaces and punctuation are dropped, so "Hola Mundo 1"
        ' becomes "holamundo".
        s = s.ToLowerInvariant.RemoveAccents()
        Dim validChars As String = "abcçdefghijklmnñopqrstuvwxyz"
        Return New String(s.ToCharArray.Where(Function(c) validChars.Contains(c)).ToArray)
    End Function

    <Extension()>
    Public Function MatchWildCards(input As String, patterns As String) As Boolean
        ' Splits on commas, trims each entry and drops blank ones, so "*.vb, !Test*," gives two
        ' patterns.
        Dim _patterns = patterns.EmptyIfNull.Split(",").Where(Function(s) s.Trim <> String.Empty).Select(Function(s) s.Trim).ToList
        Return input.MatchWildCards(_patterns)
    End Function

    ''' <summary>
    ''' Patterns are tried from last to first, and the first one that matches decides. A match on a
    ''' pattern starting with "!" returns False, and any other match returns True. No match returns
    ''' False, and an empty or missing list is treated as "*", which matches everything. Example:
    ''' with "*.vb" then "!Test*", "TestA.vb" hits "!Test*" first and is rejected, while "Main.vb"
    ''' falls through to "*.vb" and is accepted.
    ''' </summary>
    <Extension()>
    Public Function MatchWildCards(input As String, patterns As IEnumerable(Of String)) As Boolean

        If patterns.IsNullOrEmpty Then patterns = {"*"}

        ' The "!" is stripped from the pattern used for matching but kept in wild so the decision
        ' can see it. Matching is case-insensitive because both sides are upper-cased invariantly.
        Dim wildCardsUpper = From wild In patterns.Reverse Select wild, pattern = wild.TrimStart("!"c).ToUpperInvariant()

        Dim cola = From wild In wildCardsUpper Where MatchWildCard(input.ToUpperInvariant(), wild.pattern)
        Return (From wild In cola Select Not wild.wild.StartsWith("!")).FirstOrDefault()
    End Function

    ''' <summary>
    ''' Recursive matcher where "?" is exactly one character and "*" is any run, including none. A
    ''' leading or trailing "?" drops one character from both sides. A leading "*" either matches
    ''' nothing or eats one input character, and a trailing "*" does the same from the end.
    ''' Otherwise the first characters must be equal. An empty input matches only a pattern made of
    ''' "*" alone. Example: "A*C" against "ABC" drops the shared "A". Then "*C" against "BC" tries
    ''' "C" versus "BC" (fails) and "*C" versus "C", which succeeds once the "*" is dropped.
    ''' </summary>
    Private Function MatchWildCard(input As String, pattern As String) As Boolean
        If String.Compare(pattern, input) = 0 Then
            Return True
        End If
        If String.IsNullOrEmpty(input) Then Return String.IsNullOrEmpty(pattern.Trim("*"c))
        If pattern.Length = 0 Then Return False
        If pattern.StartsWith("?") Then
            Return MatchWildCard(input.Substring(1), pattern.Substring(1))
        ElseIf pattern.EndsWith("?") Then
            Return MatchWildCard(input.Substring(0, input.Length - 1), pattern.Substring(0, pattern.Length - 1))
        End If
        If pattern.StartsWith("*") Then
            Return (MatchWildCard(input, pattern.Substring(1)) OrElse MatchWildCard(input.Substring(1), pattern))
        ElseIf pattern.EndsWith("*") Then
            Return (MatchWildCard(input, pattern.Substring(0, pattern.Length - 1)) OrElse MatchWildCard(input.Substring(0, input.Length - 1), pattern))
        ElseIf pattern.Left(1) = input.Left(1) Then
            Return MatchWildCard(input.Substring(1), pattern.Substring(1))
        End If
        Return False
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function TryToExistingFileInfo(path As String) As FileInfo
        Try
            Dim fi = path.ToFileInfo(Nothing)
            If fi.Exists Then
                Return fi
            End If
        Catch ex As System.Exception

        End Try
        Return Nothing
    End Function

    <Extension()>
    Public Function TryUnzip(cadena As String) As String
        ' If UnZip throws, the input comes back unchanged, so text that may or may not be
        ' compressed can be passed in.
        Return [Try](Function() cadena.UnZip(), cadena)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function UnzipSecure(cadena As String) As String
        ' Calls UnZip in Sydadex.Sql.ExtensionesDeString explicitly; unlike TryUnzip, any
        ' exception reaches the caller.
        Return Sydadex.Sql.ExtensionesDeString.UnZip(cadena)
    End Function

    ''' <summary>
    ''' Aplica un formato dado en SydadexSql a un objeto
    ''' </summary>
    ''' <param name="pattern">Formato al estilo de SydadexSql</param>
    ''' <param name="obj">Objeto</param>
    ''' <returns></returns>
    <Extension>
    Public Function ApplyFormatTo(pattern As String, obj As Object) As String
        ' Checks run in a fixed order. A missing value or DBNull gives "", an empty pattern gives
        ' ToString(), and a composite pattern with braces goes through String.Format. Only then is
        ' the pattern used as a format string for numbers (converted to Double), DateTime or
        ' TimeSpan. Example: "{0:N2} €" with 5 takes the composite branch, while "N2" with 5
        ' reaches the numeric branch and gives "5.00" under an English culture.
        If obj Is Nothing OrElse obj Is DBNull.Value Then Return ""
        If pattern.IsNullOrEmpty Then Return obj.ToString()
        If IsPattern(pattern) Then Return String.Format(pattern, obj)

        If obj.GetType().IsNumericType Then
            Return CDbl(obj).ToString(pattern)
        ElseIf TypeOf obj Is DateTime Then
            Return CDate(obj).ToString(pattern)
        ElseIf TypeOf obj Is TimeSpan Then
            Dim ts As TimeSpan = obj
            Return ts.ToString(pattern)
        Else
            Return obj.ToString()
        End If

    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function DisplayFormatToFormatPattern(stringFormat As String) As String
        If stringFormat.IsNullOrEmpty Then
            Return "{0}"
        Else
            Return String.Format("{{0:{0}}}", stringFormat)
        End If
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function IsPattern(pattern As String) As Boolean
        Return pattern.Replace("{{", String.Empty).Contains("{") AndAlso pattern.Replace("}}", String.Empty).Contains("}")
    End Function

    ''' <summary>
    ''' Codifica una cadena válida Url.
    ''' La mayoría de los caracteres no válidos se convierten en código hexadecimal, excepto el espacio que se
    ''' convierte a signo más (+)
    ''' </summary>
    ''' <param name="cadena"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()>
    Public Function UrlEncode(cadena As String) As String
        Return WebUtility.UrlEncode(cadena)
    End Function

    ''' <summary>
    ''' Decodifica una cadena válida Url.
    ''' Cada secuencia de código hexadecimal se convierte en carácter, la secuencia %20 se convierte en espacio
    ''' y los signos más se dejan como signos más.
    ''' </summary>
    ''' <param name="cadena"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()>
    Function UrlDecode(cadena As String) As String
        Return WebUtility.UrlDecode(cadena)
    End Function

    ''' <summary>
    ''' Descodifica un texto quitando la codificación de los caracteres que no tienen codificación ASCII
    ''' </summary>
    ''' <param name="texto"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Function HtmlDecode(texto As String) As String
        Return WebUtility.HtmlDecode(texto)
    End Function

    ''' <summary>
    ''' Codifica un texto añadiéndole soporte a los caracteres que no tienen codificación ASCII
    ''' </summary>
    ''' <param name="texto"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Function HtmlEncode(texto As String) As String
        ' Each line from Lineas is encoded separately and the lines are joined with "<br/>", so
        ' line breaks survive as HTML breaks.
        Return String.Join("<br/>", texto.
            Lineas.
            Select(Function(s) HtmlEncodeLine(s)))
    End Function

    ''' <summary>
    ''' After HtmlEncode, every character whose Ascii code is 32 or less, except tab, is treated as
    ''' a space. Such characters before the first visible character of the line become "&amp;#160;",
    ''' and any later one becomes a plain space. Example: "  a b" gives "&amp;#160;&amp;#160;a b".
    ''' The flag is never set back to True, so only leading spaces keep their width.
    ''' </summary>
    Private Function HtmlEncodeLine(texto As String) As String
        texto = WebUtility.HtmlEncode(texto)

        Dim result As New Text.StringBuilder
        Dim isFirstNobreakingSpace = True
        For Each c In texto
            Dim code As Integer = c.Ascii
            If code > 32 OrElse code = 9 Then
                result.Append(c)
                isFirstNobreakingSpace = False
            Else
                If (isFirstNobreakingSpace) Then
                    result.Append("&#160;")
                Else
                    result.Append(" ")
                End If
            End If
        Next
        Return result.ToString

    End Function

    ''' <summary>
    ''' Indica si la posición está entre corchetes.
    ''' </summary>
    ''' <param name="texto"></param>
    ''' <param name="pos"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function PosicionEntreCorchetes(texto As String, pos As Integer) As Boolean
        ' Finds the last "[" at or before pos, then the first "]" after that "[". pos counts as
        ' bracketed when that "]" is at or after pos, so in "a[b]c" the "c" is not bracketed. pos
        ' must be below the text length, because Substring(0, pos + 1) is taken.
        Dim startPos = texto.Substring(0, pos + 1).LastIndexOf("[")
        If (startPos >= 0 AndAlso startPos <= pos) Then
            Dim endPos = texto.Substring(startPos, texto.Length - startPos).IndexOf("]")
            Return (endPos >= 0 AndAlso endPos + startPos >= pos)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Devuelve un string con los paréntesis, corchetes, o llaves de comienzo y fin de array contenidos en un texto
    ''' para una posición dada
    ''' </summary>
    ''' <param name="texto"></param>
    ''' <param name="pos"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Function IdentificadorEnLaPosicion(texto As String, pos As Integer) As String
        ' Builds the identifier under pos, extending left and right until an invalid character.
        ' Bracketed names count as one unit, so spaces and symbols inside brackets are kept, and
        ' dots are not in the invalid list, so qualified names stay joined. Example: in
        ' "[dbo].[Tabla x]" with pos on "T", the backward scan adds "[", then ".", then reads
        ' "[dbo]" whole through LeerPalabraEncorchetadaEn. The forward scan keeps the space and
        ' stops after the closing "]", giving "[dbo].[Tabla x]". An out-of-range pos gives an
        ' empty string.
        If (texto.Length > pos AndAlso pos >= 0) Then
            'Construimos la palabra el pocisión de cursor, tanto por delante como por detrás
            Dim result As String = texto.ElementAt(pos)
            Dim sufix As String = String.Empty
            ' corcheteAdelante means the backward scan still has to take in the opening "[" of the
            ' current bracket, and corcheteAtras means the forward scan must take in its closing
            ' "]". Neither applies when pos is on that bracket itself.
            Dim corcheteAdelante As Boolean = PosicionEntreCorchetes(texto, pos)
            Dim corcheteAtras As Boolean = corcheteAdelante
            corcheteAdelante = (corcheteAdelante AndAlso result <> "[")
            corcheteAtras = (corcheteAtras AndAlso result <> "]")

            Const caracteresNoValidos As String = "[]{}(),;:'¿?/\""'|!¡·#~&¬=+^* "
            Dim invalidChars As Char() = (caracteresNoValidos & vbTab & vbCr).ToCharArray

            ' A delimiter under the cursor outside any bracket is returned alone.
            If (invalidChars.Contains(texto.ElementAt(pos)) AndAlso Not corcheteAtras AndAlso Not corcheteAdelante) Then Return texto.ElementAt(pos)

            'Si hay posiciones anteriores...
            If (pos > 0) Then
                For i = pos - 1 To 0 Step -1
                    Dim c As Char = texto.ElementAt(i)
                    If (c = "["c AndAlso corcheteAdelante) Then
                        result = c & result
                        corcheteAdelante = False
                    ElseIf (c = "]"c) Then
                        'buscamos el corchete de apertura hasta donde podamos... Si no comprobamos que el corchete de cierre
                        'la palabra no se considera así
                        If (texto.ElementAtOrDefault(i + 1) = "["c) Then Exit For
                        'Debemos de calcular la longitud de la palabra a partir de LeerPalabraEntrecorchetadaEn(texto, i)
                        result = LeerPalabraEncorchetadaEn(texto, i) & result
                        ' result ends at pos, so this moves i to the first character gathered so
                        ' far, and the loop's Step -1 then continues just before the bracketed
                        ' word that was read.
                        i = pos - (result.Length - 1)
                    Else
                        ' Outside brackets an invalid character ends the word; while
                        ' corcheteAdelante is still set, the scan is inside the bracket and keeps
                        ' spaces and symbols.
                        If (invalidChars.Contains(c) AndAlso Not corcheteAdelante) Then Exit For
                        result = c & result
                    End If
                Next
            End If

            For i = pos + 1 To texto.Length - 1
                Dim c As Char = texto.ElementAt(i)
                If (c = "]"c AndAlso corcheteAtras) Then
                    sufix += c
                    corcheteAtras = False
                ElseIf (c = "["c) Then
                    ' Two adjacent groups "][" are not joined: the forward scan stops at a "["
                    ' that directly follows "]".
                    If (texto.ElementAtOrDefault(i - 1) = "]"c) Then Exit For
                    sufix = sufix & LeerPalabraEncorchetadaEn(texto, i)
                    ' sufix starts at pos + 1, so its last character is at pos + sufix.Length, and
                    ' the next iteration resumes right after the bracketed word.
                    i = pos + sufix.Length
                Else
                    If (invalidChars.Contains(c) AndAlso Not corcheteAtras) Then Exit For
                    sufix = sufix & c
                End If

            Next

            Return result & sufix
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Reads a complete bracketed word starting at a bracket. From "]" it walks backwards to the
    ''' opening "[", and from "[" it walks forwards to the closing "]", recursing into nested groups
    ''' and moving i past them. Any other character is returned alone, as is a "]" at position 0.
    ''' Example: for "[dbo]" at the "]", it gathers "o", "b" and "d" and stops after adding "[".
    ''' </summary>
    Private Function LeerPalabraEncorchetadaEn(texto As String, pos As Integer) As String
        Dim result As String = texto.ElementAt(pos)
        If result = "]" AndAlso pos > 0 Then 'Hay que leer hacia detrás hasta llegar a un corchete de apertura [ o a la posición 0
            For i = pos - 1 To 0 Step -1
                Dim c As Char = texto.ElementAt(i)
                If (c = "]"c) Then
                    result = LeerPalabraEncorchetadaEn(texto, i) & result
                    i = pos - result.Length + 1
                Else
                    result = c & result
                End If
                If (c = "["c) Then
                    Exit For
                End If
            Next

        ElseIf result = "[" Then
            For i = pos + 1 To texto.Length - 1
                Dim c As Char = texto.ElementAt(i)
                If (c = "["c) Then
                    result = result & LeerPalabraEncorchetadaEn(texto, i)
                    i = pos + result.Length - 1
                Else
                    result = result & c
                End If
                If (c = "]"c) Then
                    Exit For
                End If
            Next
        End If
        Return result
    End Function


    <Extension()>
    Public Function IsRelativePath(ByVal path As String) As Boolean
        ' Text that Uri cannot parse counts as not relative, as does any absolute URI.
        Dim u As Uri = [Try](Function() New Uri(path, UriKind.RelativeOrAbsolute), Nothing)
        Return (u IsNot Nothing) AndAlso Not u.IsAbsoluteUri
    End Function

    <Extension()>
    Public Function RemoveDoubleSpaces(text As String) As String
        ' SkipEmpties removes the empty pieces that runs of spaces produce, so runs shrink to one
        ' space and leading and trailing spaces disappear. Tabs and line breaks are not touched.
        Return text.Split(" ").SkipEmpties().Join(" ")
    End Function

    <Extension()>
    Public Function ToValidFilename(nameWithoutExtension As String) As String
        ' Question marks are removed, slashes and colons become spaces, and dots become commas, so
        ' the result never carries an extension of its own. ":\" is replaced before "\" and ":",
        ' so a drive prefix becomes a single space, and spaces are collapsed at the end.
        Return nameWithoutExtension.RemoveNotNormalChars.
           Replace("?", String.Empty).
           Replace("¿", String.Empty).
           Replace(":\", " ").
           Replace("\", " ").
           Replace("/", " ").
           Replace(":", " ").
           Replace(".", ",").
           Trim().
           RemoveDoubleSpaces()
    End Function

    <Extension>
    Public Function CodifyLicNumber(licNumber As String) As String
        If licNumber Is Nothing Then
            Return String.Empty
        End If
        Dim result As String = licNumber.Split("-").First
        Dim stars As String = Regex.Replace(licNumber, "[A-Z0-9]", "*")

        Return $"{result}{stars.Substring(4)}"
    End Function

    ''' <summary>
    ''' Comenta las líneas de una consulta SQL.
    ''' </summary>
    ''' <param name="cadena"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension>
    Public Function CommentSql(cadena As String) As String
        ' Passes "-- " to Tabulado as the prefix.
        Return cadena.Tabulado("-- ")
    End Function


    <Runtime.CompilerServices.Extension>
    Public Function ApplyReplacements(cadena As String, engine As EngineContext) As String
        ' engine may be Nothing, in which case Nothing is passed on as the replacement set.
        Return cadena.Replace(engine?.AllReplacements)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function TryToInstructions(sydadexSql As String) As IEnumerable(Of IStatement)
        ' A parse error gives Nothing instead of an exception.
        Return [Try](Function() sydadexSql.ToInstructions, Nothing)
    End Function

    <Extension()>
    Public Function DistinctCaseInsensitive(values As IEnumerable(Of String)) As IEnumerable(Of String)
        ' Equality is decided by StringEqualityComparer, and Distinct keeps the first of each
        ' group of equal values.
        Return values.Distinct(New StringEqualityComparer)
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function ToConstantExpression(value As String, dbType As SqlDbType) As IExpression
        Dim sydadexSql As String
        If (dbType.IsDate) Then
            If (value.IsNullOrEmpty) Then
                sydadexSql = "NULL"
            Else
                sydadexSql = value.ToDate().SydadexSerialize()
            End If
        ElseIf (dbType.IsNumericType) Then
            If (value.IsNullOrEmpty) Then
                sydadexSql = "NULL"
            ElseIf (value.EsIgualA("TRUE")) Then
                ' Assigning the integer to the String variable turns it into "1".
                sydadexSql = 1
            ElseIf (value.EsIgualA("FALSE")) Then
                sydadexSql = 0
            Else
                sydadexSql = value
            End If
        Else
            sydadexSql = value.SydadexSerialize()
        End If
        Return sydadexSql.ToExpression(CType(Nothing, ICatalog))
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function ToConstantExpressionList(value As String, dbType As SqlDbType) As IExpression
        ' Splits on commas with no quoting, so a value that contains a comma becomes two values.
        ' Each piece is converted as in ToConstantExpression and evaluated, and the list of values
        ' is serialized after the EXPRESSION_LIST keyword.
        Dim values = value.Split(",").Select(Function(v) v.ToConstantExpression(dbType).GetExpressionValue()).ToList()
        Return ("EXPRESSION_LIST " & SydadexConvert.SydadexSerialize(values)).ToExpression(CType(Nothing, ICatalog))
    End Function

    <Extension>
    Public Function CleanInvalidXmlChars(text As String) As String
        ' Nothing passes through unchanged. The two characters built by
        ' ExtensionesDeInteger.ToChar are passed to Supress.
        If text Is Nothing Then Return Nothing
        Dim invalidChars = ExtensionesDeInteger.ToChar(2) & ExtensionesDeInteger.ToChar(3)
        Return text.Supress(invalidChars)
    End Function


    <System.Runtime.CompilerServices.Extension()>
    Public Function ToParameterList(cadena As String) As ParameterList
        ' Prepends the PARAMETER_LIST keyword so SydadexDeserialize reads the text as a
        ' ParameterList; cadena must hold only what follows that keyword.
        Return $"PARAMETER_LIST{cadena}".SydadexDeserialize(Of ParameterList)()
    End Function


    <Extension>
    Public Function IsEmptyCode(Code As String) As Boolean
        ' Returns True for an empty string or for text whose every line is blank after Trim; the
        ' first line with content returns False at once.
        Dim emptyLineSpaces As New StringReader(Code)
        Dim line = emptyLineSpaces.ReadLine()
        While line IsNot Nothing
            If line.Trim() <> String.Empty Then Return False
            line = emptyLineSpaces.ReadLine()
        End While
        Return True
    End Function


    ''' <summary>
    ''' Evalúa la expresión expresada en un string
    ''' </summary>
    ''' <param name="sydadexSqlExpression"></param>
    ''' <param name="engine"></param>
    ''' <returns></returns>
    <Extension>
    Public Function Evaluate(sydadexSqlExpression As String, engine As EngineContext) As Object
        ' Nothing returns Nothing without parsing; otherwise the text is parsed as a SydadexSql
        ' expression and evaluated against engine.
        If sydadexSqlExpression Is Nothing Then Return Nothing
        Return sydadexSqlExpression.ToExpression().Evaluate(engine)
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function TryToInt(ByVal num As String) As Integer
        Try
            Return num
        Catch ex As Exception
            Return 0
        End Try
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function ToInt(ByVal num As String) As Integer
        Return If(num Is Nothing, 0, CInt(num))
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function RouteParts(path As String) As List(Of String)
        ' Nothing stays Nothing. Otherwise leading and trailing slashes are removed before
        ' splitting on "/", so "/api/users/" gives {"api", "users"}; inner backslashes are not
        ' split.
        Return If(path Is Nothing, Nothing, path.TrimSlashes().Split("/"c).ToList())
    End Function
    <Runtime.CompilerServices.Extension()>
    Public Function TrimSlashes(path As String) As String
        Return If(path Is Nothing, Nothing, path.TrimStartingSlash().TrimFinalSlash())
    End Function
    ''' <summary>
    ''' Si el strign acaba en /, la quita
    ''' </summary>
    ''' <param name="path"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function TrimFinalSlash(path As String) As String
        ' Backslashes are trimmed before slashes, so "x/\" becomes "x" but "x\/" keeps its
        ' backslash as "x\".
        Return path?.TrimEnd("\"c).TrimEnd("/"c)
    End Function

    ''' <summary>
    ''' Si el string empieza por /, la quita
    ''' </summary>
    ''' <param name="path"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function TrimStartingSlash(path As String) As String
        ' Backslashes are trimmed before slashes, so "\/x" becomes "x" but "/\x" keeps its
        ' backslash as "\x".
        Return path?.TrimStart("\"c).TrimStart("/"c)
    End Function

    ''' <summary>
    ''' Devuelve un path reemplazando las contrabarras por barras normales.
    ''' Es el tipo de barra usado en la web.
    ''' </summary>
    ''' <param name="path"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function ToWebSlashes(path As String) As String
        Return path?.Replace("\", "/")
    End Function
    ''' <summary>
    ''' Devuelve un path reemplazando las barras normales por contrabarras.
    ''' Es el tipo de barra usado en Windows.
    ''' </summary>
    ''' <param name="path"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function ToWindowsSlashes(path As String) As String
        Return path.Replace("/", "\")
    End Function


    <Runtime.CompilerServices.Extension()>
    Public Function AddYamleHeader(content As String, yaml As String) As String
        If Not yaml.IsNullOrEmpty Then
            Dim sb As New System.Text.StringBuilder
            sb.AppendLine("---")
            sb.AppendLine(yaml.TrimEndWhitespaces())
            sb.AppendLine("---")
            sb.AppendLine()
            sb.Append(content.EmptyIfNull)
            Return sb.ToString
        Else
            Return content.EmptyIfNull
        End If
    End Function


    <Runtime.CompilerServices.Extension()>
    Public Function YamlHeaderToYamlDictionary(header As String) As StringDictionary(Of String)
        Dim result As New StringDictionary(Of String)
        For Each line In header.Lineas.SkipEmpties
            If line.Contains(":") Then
                Dim key = line.YamlKey
                Dim value = line.SplitInTwo(":").TrimAllWhitespace.QuitaComillas
                result.AddOrUpdate(key, value)
            End If
        Next
        Return result
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function AddSydadexXmlHeader(content As String, sydadexXmlHeader As ExpressionDictionary) As String
        If Not sydadexXmlHeader.IsNullOrEmpty Then
            Dim sb As New System.Text.StringBuilder
            sb.AppendLine("---")
            For Each kvp In sydadexXmlHeader
                ' Keys are bracketed when needed and values serialized, so they can be parsed back
                ' as SydadexSql. The separator is "=", not ":".
                sb.AppendLine(String.Format("{0}={1}", kvp.Key.EncorchetaSiToca, kvp.Value.SydadexSerialize))
            Next
            sb.AppendLine("---")
            sb.AppendLine()
            sb.Append(content.EmptyIfNull)
            Return sb.ToString
        Else
            Return content.EmptyIfNull
        End If
    End Function


    <Runtime.CompilerServices.Extension()>
    Public Function ReplaceSpecialCharsOnXmlMap(input As String) As String

        ' Replace the euro sign with _x20AC_
        input = input.Replace("€", "_x20AC_")

        ' Produces the _xHHHH_ form: the character's code from Ascii is written as four upper-case
        ' hexadecimal digits. A digit is encoded only when it is the first character; after that,
        ' each listed symbol and space is encoded wherever it appears.
        Dim replaceWithHex4 = Function(match As Match)
                                  Return String.Format("_x{0:X4}_", match.Value(0).Ascii)
                              End Function

        ' Replace a digit at the beginning of the string
        input = Regex.Replace(input, "^[0-9]", replaceWithHex4)

        ' Replace special characters within the string with their corresponding hexadecimal representation
        Return Regex.Replace(input, "[ \€\%\#\&\/\+\,\$\@\?\¿\!\¡\*\~\'\¬\=\(\)\|\\]", replaceWithHex4)
    End Function


    <Extension()>
    Public Function TryToAbsoluteUri(absoluteUri As String) As Uri
        Try
            Return absoluteUri.ToAbsoluteUri()
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    <Extension()>
    Public Function ToPathString(path As String) As PathString
        ' Nothing becomes an empty PathString. A non-empty value must start with "/" or the
        ' PathString constructor throws ArgumentException.
        Return New PathString(path.EmptyIfNull)
    End Function

    <Extension()>
    Public Function ToRouteString(path As String) As RouteString
        Return New RouteString(path.EmptyIfNull)
    End Function


    <Runtime.CompilerServices.Extension()>
    Public Function TakeLines(text As String, lines As Integer) As String
        ' Lines are rejoined with CRLF whatever the original line endings were, and no line break
        ' follows the last line taken.
        Return String.Join(vbCrLf, text.Lineas.Take(lines))
    End Function

    ''' <summary>
    ''' Aplica interpollación
    ''' </summary>
    ''' <param name="text"></param>
    ''' <param name="engine"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()>
    Public Function Interpolate(text As String, engine As EngineContext) As String
        ' The text is turned into a string-interpolation expression and evaluated against engine
        ' as a String.
        Return text.ToStringInterpolationExpression().Evaluate(Of String)(engine)
    End Function


    ''' <summary>
    ''' Transforma un querystring en una colección de NameValue
    ''' </summary>
    ''' <param name="query"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function ToUrlParametersValueCollection(query As String) As NameValueCollection
        ' Nothing or empty input returns Nothing, not an empty collection. A leading "?" is
        ' dropped and the query is split on "&". The name is the part before the first "=", and a
        ' parameter without "=" is added with an empty value. Values are not URL-decoded, and a
        ' repeated name keeps all its values because NameValueCollection.Add appends.
        If query.IsNullOrEmpty Then
            Return Nothing
        Else
            Dim result As New NameValueCollection
            For Each parametro In query.TrimStart("?"c).Split("&"c)
                Dim nombreParam = parametro.Split("="c).First
                Dim valorParam = String.Empty
                If parametro.Contains("=") Then
                    valorParam = parametro.Substring(parametro.FindString("="))
                End If
                result.Add(nombreParam, valorParam)
            Next
            Return result
        End If

    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ToPostParametersValueCollection(postData As String) As NameValueCollection
        ' The whole body is stored under the single key "p"; Nothing or empty gives Nothing.
        If postData.IsNullOrEmpty Then
            Return Nothing
        Else
            Return New NameValueCollection From {{"p", postData}}
        End If
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function ReplaceCaseInsensitive(texto As String, original As String, nuevo As String) As String
        ' original is used as a regular expression in which only dots are escaped, so other regex
        ' symbols keep their meaning, and "$" sequences in nuevo act as substitutions. Example:
        ' ("Total.Ventas", "total.ventas", "X") gives "X".
        Return Regex.Replace(texto, original.Replace(".", "\."), nuevo, RegexOptions.IgnoreCase)
    End Function


    ''' <summary>
    ''' Codifica un string con código SydadexSQL, si es necesario, para que
    ''' al decodificarlo de nuevo devuelva el mismo string.
    ''' </summary>
    ''' <param name="item"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function EncodeValue(item As Object) As String
        ' Values that are not strings always take the serialize branch.
        If item Is Nothing Then Return Nothing
        ' Strings that SydadexSql would read as something else (numbers, NULL, YES/NO, quotes,
        ' edge spaces, several lines) are serialized, so DecodeValue returns the same string.
        ' "abc" is returned as it is. "12" is serialized.
        If (TypeOf (item) Is String AndAlso Not (IsConfusingString(item.ToString))) Then
            Return item.ToString
        Else
            Return SydadexConvert.SydadexSerialize(item)
        End If
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function DecodeValue(Of T)(item As String) As T
        Return CType(DecodeValue(item), T)
    End Function

    ''' <summary>
    ''' Interpreta un SydadexSQL y lo transforma en un objecto. Si la representación no es SydadexSQL lo interpreta como un string
    ''' </summary>
    ''' <param name="item"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function DecodeExpression(item As String) As IExpression
        ' Reverses EncodeValue. Text that IsConfusingString flags was serialized, so it is parsed
        ' as SydadexSql; any other text was stored raw and is wrapped in single quotes so it
        ' parses as a string literal. Quotes never need escaping on that path, because any text
        ' containing a quote counts as confusing. Example: "abc" becomes the literal 'abc', while
        ' "12" is parsed as the number 12.
        If item Is Nothing Then Return Nothing
        If IsConfusingString(item) Then
            Return item.ToExpression()
        Else
            Return item.ToString.EntrecomillaSimple().ToExpression()
        End If
    End Function

    ''' <summary>
    ''' Interpreta un SydadexSQL y lo transforma en un objecto. Si la representación no es SydadexSQL lo interpreta como un string
    ''' </summary>
    ''' <param name="item"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function DecodeValue(item As String) As Object
        If item Is Nothing Then Return Nothing
        ' The expression is evaluated with every context argument set to Nothing.
        Return item.DecodeExpression.Evaluate(CType(Nothing, ExpressionDictionary), Nothing, Nothing, Nothing)
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function IsConfusingString(item As String) As Boolean
        If item Is Nothing Then Return True
        If IsNumericString(item) Then Return True
        If item.EsEquivalente("NULL") Or item.EsEquivalente("SELECT_ALL") Then Return True
        If item.EsEquivalente("YES") Or item.EsEquivalente("NO") Then Return True
        If item.ContainsAny("'""") Then Return True
        If item.StartsWith(" ") Or item.EndsWith(" ") Then Return True
        If item.LinesCount > 1 Then Return True
        Return False
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function IsNumericString(item As String) As Boolean
        Dim valor As Double
        Return Double.TryParse(item, valor)
    End Function
    <Runtime.CompilerServices.Extension()>
    Public Function IsIntegerString(item As String) As Boolean
        Dim valor As Integer
        Return Integer.TryParse(item, valor)
    End Function


    ''' <summary>
    ''' Convierte un string en formato Html con un stilo css asociado en un texto preparado para el clipboard HTML
    ''' sigue la sintaxis también denominada CF_HTML reconocido pot Excel 2013 al pegar
    ''' </summary>
    ''' <param name="text">Cadena a transformar, debe ser Html válido</param>
    ''' <param name="style">Texto Css del estilo a aplicar</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function ToHtmlClipboardFormat(text As String, style As String) As String
        ' Builds CF_HTML clipboard text: a header of offsets, then a full HTML document in which
        ' the fragment sits between StartFragment and EndFragment comments. Offsets are UTF-8 byte
        ' counts from the start of the whole text. Each placeholder such as "<<<<<<<1" is eight
        ' characters long and is later replaced by the number right-aligned to eight characters,
        ' so counts measured before replacement stay valid. StartSelection and EndSelection reuse
        ' placeholders 3 and 4, and StringBuilder.Replace fills every occurrence.
        Dim result As New System.Text.StringBuilder
        Dim header As New System.Text.StringBuilder
        header.AppendLine("Version:1.0")
        header.AppendLine("StartHTML:<<<<<<<1")
        header.AppendLine("EndHTML:<<<<<<<2")
        header.AppendLine("StartFragment:<<<<<<<3")
        header.AppendLine("EndFragment:<<<<<<<4")
        'reconocemos también el formato de Excel 2013
        header.AppendLine("StartSelection:<<<<<<<3")
        header.AppendLine("EndSelection:<<<<<<<4")
        ' The header already ends in a newline, so AppendLine leaves a blank line before the HTML;
        ' StartHTML is measured after it.
        result.AppendLine(header.ToString)
        Dim dataStartHTML As Integer = System.Text.Encoding.UTF8.GetByteCount(result.ToString)

        result.AppendLine("<html>")
        result.AppendLine()
        result.AppendLine("<head>")
        If Not style.IsNullOrEmpty Then
            result.AppendLine(style.TrimEndWhitespaces)
        End If
        result.AppendLine("</head>")
        result.AppendLine()
        result.AppendLine("<body>")
        result.AppendLine()

        result.AppendLine("<!--StartFragment-->")
        ' StartFragment points just after the "<!--StartFragment-->" line, and EndFragment points
        ' just after the fragment's own line break, before the end comment.
        Dim dataStartFragment As Integer = System.Text.Encoding.UTF8.GetByteCount(result.ToString)
        result.AppendLine(text.TrimEndWhitespaces)
        Dim dataEndFragment As Integer = System.Text.Encoding.UTF8.GetByteCount(result.ToString)

        result.AppendLine("<!--EndFragment-->")
        result.AppendLine()
        result.AppendLine("</body>")
        result.AppendLine()
        result.AppendLine("</html>")
        Dim dataEndHTML As Integer = System.Text.Encoding.UTF8.GetByteCount(result.ToString)
        result.Replace("<<<<<<<1", String.Format("{0,8}", dataStartHTML))
        result.Replace("<<<<<<<2", String.Format("{0,8}", dataEndHTML))
        result.Replace("<<<<<<<3", String.Format("{0,8}", dataStartFragment))
        result.Replace("<<<<<<<4", String.Format("{0,8}", dataEndFragment))
        Return result.ToString
    End Function

    <Extension>
    Public Function ToFileExtension(ext As String) As FileExtensions
        ' Matching takes two passes. The first compares enum member names, ignoring a leading dot
        ' and using EsIgualA. Only if no name matches does the second pass check exact equality
        ' with each member's DefaultExtension. Empty input and no match both give Unknown.
        If (ext.IsNullOrEmpty) Then Return FileExtensions.Unknown

        For Each fe As FileExtensions In [Enum].GetValues(GetType(FileExtensions))
            If ext.TrimStart("."c).EsIgualA(fe.ToString) Then Return fe
        Next

        For Each fe As FileExtensions In [Enum].GetValues(GetType(FileExtensions))
            If (fe.DefaultExtension() = ext) Then Return fe
        Next
        Return FileExtensions.Unknown
    End Function

    <Extension>
    Public Function ToFileLocation(path As String) As IReadableFileLocation
        ' An absolute URI that is not a file URI goes through the Uri overload of ToFileLocation.
        ' Everything else goes through FileInfo, including relative paths, file URIs and text that
        ' is not a URI.
        Dim pathUri = path.TryToAbsoluteUri
        If (pathUri IsNot Nothing AndAlso Not pathUri.IsFile()) Then
            Return pathUri.ToFileLocation
        Else
            Return path.ToFileInfo(Nothing).ToFileLocation
        End If
    End Function
    <Extension>
    Public Function TryToFileLocation(path As String) As IReadableFileLocation
        ' Any failure while building the location gives Nothing.
        Return [Try](Function() path.ToFileLocation(), Nothing)
    End Function

    <Extension>
    Public Function PathPartsNotNull(path As String) As IEnumerable(Of String)
        ' Drops Nothing and empty parts and materializes the rest into a list.
        Return path.PathParts().Where(Function(part) part.NotIsNullOrEmpty()).ToList()
    End Function

    <Extension>
    Public Function GetFileExtensionFromFileName(fileName As String) As FileExtensions
        ' A fixed root directory is combined with the name so FileExtension can be read from the
        ' result; fileName can be a bare name.
        Return New DirectoryInfo("c:/").Combine(fileName).FileExtension
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function GetBytes(text As String, Optional encoding As System.Text.Encoding = Nothing) As Byte()
        ' UTF-8 is used when no encoding is given.
        If (encoding Is Nothing) Then encoding = System.Text.Encoding.UTF8
        Return encoding.GetBytes(text)
    End Function

    ''' <summary>
    ''' Interpreta el contenido de un string que contenga numero en hexadecimal separado por ceros
    ''' para devolver un string con los correspondientes caracteres
    ''' </summary>
    ''' <param name="hexString"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension>
    Public Function ToEmoji(hexString As String) As String
        ' The bytes from ToByteArray are decoded as UTF-8, so a multi-byte sequence becomes one
        ' character or surrogate pair.
        Return System.Text.Encoding.UTF8.GetString(hexString.ToByteArray())
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function TrimLength(text As String, maxLength As Integer) As String
        ' Keeps maxLength characters and appends "...", so the result can be three characters
        ' longer than maxLength: ("Hola mundo", 4) gives "Hola...". A text of exactly maxLength is
        ' returned unchanged.
        If text.Length > maxLength Then
            Return text.Substring(0, maxLength) & "..."
        Else
            Return text
        End If
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function Underlined(text As String) As String
        ' The dash line is as long as the whole text, so for multi-line input it follows the total
        ' length, not the last line.
        Return text & vbCrLf & New String("-"c, text.Length)
    End Function

    ''' <summary>
    ''' Devuelve un string añadido con los saltos de líneas que se pasan como parámetro
    ''' </summary>
    ''' <param name="text"></param>
    ''' <param name="lines"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function EmptyLine(text As String, Optional lines As Integer = 1) As String
        ' Trailing whitespace is removed first, then one line break is appended per requested
        ' line. With the default of 1 the text ends in a single newline, and 0 appends none.
        Dim result As New System.Text.StringBuilder
        result.Append(text.TrimEndWhitespaces)
        For Each i In ExtensionesDeDouble.Range(lines, 0)
            result.AppendLine()
        Next
        Return result.ToString()
    End Function


    ''' <summary>
    ''' Si alguna de las cadenas pasadas en starts coincide con el inicio de txt devuelve true
    ''' </summary>
    ''' <param name="txt"></param>
    ''' <param name="starts"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function StartsWith(txt As String, starts As IEnumerable(Of String)) As Boolean
        ' An empty list gives False; each candidate is checked with the culture-sensitive
        ' String.StartsWith.
        Return Not starts.Where(Function(v) txt.StartsWith(v)).IsEmpty
    End Function
    ''' <summary>
    ''' Si alguna de las cadenas pasadas en values coincide con el final de txt devuelve true
    ''' </summary>
    ''' <param name="txt"></param>
    ''' <param name="values"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function EndsWith(txt As String, values As IEnumerable(Of String)) As Boolean
        ' An empty list gives False; each candidate is checked with the culture-sensitive
        ' String.EndsWith.
        Return Not values.Where(Function(v) txt.EndsWith(v)).IsEmpty
    End Function


    ''' <summary>
    ''' Extrae los elementos de markdown de un documento
    ''' </summary>
    ''' <param name="markdownText"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function MarkdownParts(markdownText As String) As List(Of MarkdownPart)
        ' Header lines that start with "|||/" or "|||\" close the current container, so the parts
        ' that follow have no parent.
        Const MarkdownCommentsChars As String = "|||"
        ' Splits the text at every line that MarkdownPart.IsValidMarkdownPartHeader accepts;
        ' header lines never go into any content. The part holding the text before the first
        ' header is always added, even when empty, and has no header. A header part gets the
        ' current container as Parent, and a container header becomes the new current container.
        Dim result As New List(Of MarkdownPart)
        Dim mp As New MarkdownPart
        Dim contentBuilder As New System.Text.StringBuilder
        Dim parent As ContainerElement = Nothing
        For Each line In markdownText.Lineas
            If MarkdownPart.IsValidMarkdownPartHeader(line) Then
                mp.Content = contentBuilder.ToString
                result.Add(mp)
                contentBuilder = New System.Text.StringBuilder
                mp = New MarkdownPart
                If Not line.StartsWith({$"{MarkdownCommentsChars}/", $"{MarkdownCommentsChars}\"}) Then
                    mp.Header = line
                    If mp.IsContainer Then parent = mp.ContainerElement
                    mp.Parent = parent
                Else
                    parent = Nothing 'Esto está por si hay un hijo de un componente 2 veces seguidas y cuando este seguido de una zona normal.
                End If
            Else
                contentBuilder.AppendLine(line)
            End If
        Next
        ' The last part is flushed here, because inside the loop only a new header closes a part.
        mp.Content = contentBuilder.ToString
        result.Add(mp)
        Return result
    End Function

    <Extension()>
    Public Function MarkDownTransform(markdownText As String) As String
        ' Uses the uriResolver overload with no resolver.
        Return markdownText.MarkDownTransform(Nothing)
    End Function

    ''' <summary>
    ''' Transforma un texto markdown en un fragmento XML de Html
    ''' </summary>
    ''' <param name="md"></param>
    ''' <param name="engine">Opciones como la presencia de templates</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function BodyMarkdownTransform(md As String, Optional engine As EngineContext = Nothing) As XElement
        ' AddMarkdownTransform dereferences engine.MarkdownOptions directly, so the engine and its
        ' options are created here when missing.
        If (engine Is Nothing) Then engine = New EngineContext With {.MarkdownOptions = New MarkdownOptions}
        If (engine.MarkdownOptions Is Nothing) Then engine.MarkdownOptions = New MarkdownOptions()
        Dim result As XElement = <div/>
        result.AddMarkdownTransform(md, engine)
        Return result
    End Function

    ''' <summary>
    ''' Crea un documento HTML a partir de markdownText con estilos de markdown que le quedan muy bien
    ''' </summary>
    ''' <param name="md"></param>
    ''' <param name="engine">Opciones como la presencia de templates</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function NiceMarkdownTransform(md As String, Optional engine As EngineContext = Nothing) As XDocument
        If (engine Is Nothing) Then engine = New EngineContext With {.MarkdownOptions = New MarkdownOptions}
        If (engine.MarkdownOptions Is Nothing) Then engine.MarkdownOptions = New MarkdownOptions()
        ' The page comes from CommonResources.DefaultMarkdownTemplateHtml, which must contain
        ' exactly one head and exactly one div in its body, since both are taken with Single.
        Dim result = CommonResources.DefaultMarkdownTemplateHtml
        Dim head = result.Root.DescendantsNamed("head").Single
        If engine?.MarkdownOptions IsNot Nothing Then
            For Each ss In engine.MarkdownOptions.Stylesheets
                head.AddStylesheet(ss)
            Next
            For Each script In engine.MarkdownOptions.Scripts
                head.AddScript(script)
            Next
            'Los Scripts de código van a head en lugar de al final para que jquery ya esté disponible y no tengamos que esperar a que esté disponible.
            For Each script In engine.MarkdownOptions.CodeScripts
                head.AddElement("script", script)
            Next
        End If
        result.Body.DescendantsNamed("div").Single.AddMarkdownTransform(md, engine)
        Return result
    End Function

    <Extension>
    Private Sub AddMarkdownTransform(divMarkdown As XElement, md As String, Optional engine As EngineContext = Nothing)
        ' Bag and UpdateCode live on the engine's MarkdownOptions and are read at the end of this
        ' method. Clearing them first keeps data from an earlier transform out of this document's
        ' script. Templates are expanded before the text is split into parts.
        engine.MarkdownOptions.Bag.Clear()
        engine.MarkdownOptions.UpdateCode.Clear()
        md = md.ApplyMarkdownTemplates(engine)

        Dim parts = md.MarkdownParts
        For Each part In parts
            ' A container becomes one element from DivItem, holding the single XElement of every
            ' part whose Parent is that container. Parts with a parent are therefore added only
            ' inside their container, and parts without one are added directly.
            If (part.IsContainer) Then
                Dim contentItem = part.ContainerElement.DivItem
                contentItem.Add(parts.Where(Function(p) p.Parent Is part.ContainerElement).Select(Function(p) p.XElements.Single).ToList)
                divMarkdown.Add(contentItem)
            ElseIf (part.Parent Is Nothing) Then
                divMarkdown.Add(part.XElements)
            End If
        Next

        'Hay que añadir los id a los títulos para que sus links del índice funcionen
        For Each h In divMarkdown.DescendantsNamed({"h1", "h2", "h3", "h4", "h5", "h6"})
            If Not h.HasAttribute("id") Then
                h.AddAttribute("id", h.Value.NiceUrlName()) 'Titles links use lowercase and dashes instead of spaces
            End If
        Next
        Dim bag = engine?.MarkdownOptions?.Bag
        ' With a non-empty Bag, a script is added that assigns the bag's JSON to data, wraps the
        ' UpdateCode lines in an Update function and calls it through jQuery's $(() => ...) once
        ' the page is ready.
        If Not bag.IsNullOrEmpty Then
            Dim sb As New System.Text.StringBuilder
            sb.AppendLine($"data={bag.JsonSerialize()}".NoTranslate)
            sb.AppendLine("function Update(){".NoTranslate)
            sb.AppendLine(engine.MarkdownOptions.UpdateCode.JoinLines.Tabulado)
            sb.AppendLine("}")
            sb.AppendLine("$(() => {Update();});".NoTranslate)
            divMarkdown.AddScript(sb.ToString)
        End If
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Function ApplyMarkdownTemplates(md As String, engine As EngineContext) As String
        ' A missing MarkdownOptions is created before the templates run. engine itself may stay
        ' Nothing and is passed to TemplateMatch.Transform as it is, which supplies the
        ' replacement for each block that CodeMarkdownPattern matches.
        If engine IsNot Nothing Then
            If (engine.MarkdownOptions Is Nothing) Then engine.MarkdownOptions = New MarkdownOptions()
        End If
        Return md.ReplaceRegEx(CodeMarkdownPattern, New System.Text.RegularExpressions.MatchEvaluator(Function(m) TemplateMatch.Transform(m, engine)), RegexOptions.Singleline)
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function GetObjectData(md As String, objectId As String, engine As EngineContext) As ObjectData
        ' Returns the ObjectData of the block whose ObjectId equals objectId. No match gives
        ' Nothing, and more than one match throws from SingleOrDefault. Ids are character offsets
        ' in md, so objectId must come from the same text that is searched here.
        Return md.
                Matches(CodeMarkdownPattern, RegexOptions.Singleline).
                Where(Function(m) m.ObjectId() = objectId).
                Select(Function(m) New With {m, .templateMatch = New TemplateMatch(m)}).
                Select(Function(a) a.templateMatch.GetObjectData(engine)).SingleOrDefault
    End Function

    <Runtime.CompilerServices.Extension()>
    Friend Function ObjectId(match As Match) As String
        ' The id is "object" followed by the match's character offset: a block starting at index
        ' 120 gets "object120". Ids are therefore unique within one text but change when text
        ' before the block changes.
        Return $"object{match.Index}".NoTranslate
    End Function



    ''' <summary>
    ''' uriResolver resuelve el problema de los links en las imágenes
    ''' </summary>
    ''' <param name="markdownText"></param>
    ''' <param name="uriResolver">uriResolver(image.Url)</param>
    ''' <returns></returns>
    <Extension()>
    Public Function MarkDownTransform(markdownText As String, uriResolver As Func(Of String, String)) As String
        ' Nothing is turned into "" before Statics.MarkdownConverter runs.
        Return Statics.MarkdownConverter.MarkDownTransform(markdownText.EmptyIfNull, uriResolver)
    End Function


    <Extension()>
    Public Function IsValidXML(xml As String) As Boolean
        ' The text counts as valid when it parses inside a wrapping root element, so fragments
        ' with several top-level elements are valid too.
        Return xml.TryToXElements IsNot Nothing
    End Function

    <Extension()>
    Public Function TryToXElements(xml As String) As IEnumerable(Of XElement)
        ' A parse error gives Nothing.
        Return [Try](Function() xml.ToXElements(), Nothing)
    End Function

    <Extension()>
    Public Function ToXElements(xml As String) As IEnumerable(Of XElement)
        ' Wrapping in <root> lets a fragment with several top-level elements parse. Only element
        ' children are returned, so top-level text is dropped.
        Return $"<root>{xml}</root>".ToXml.Root.Elements
    End Function


    <Extension()>
    Public Sub FixScripts(item As XElement)
        'la normalización de espacios puede pasar con los elementos script. Si no tienen texto se autocierran y hay problemas a veces
        'Esa página por ejemplo
        'https://www.w3schools.com/jsref/jsref_event_byprefix_abort.asp
        For Each script In item.DescendantsNamed("script").ToList()
            'Una parche para salvar el fallo de w3schools que produce asignación de namespaces
            If script.Attributes.Count = 0 AndAlso script.Value IsNot Nothing Then
                ' ToList above snapshots the script elements because each one may be removed from
                ' the tree inside the loop; the new XScript is inserted after the old element
                ' before the removal, so it takes the same place.
                Dim newScript = New XScript(script.Value)
                script.AddAfterSelf(newScript)
                script.Remove()
            End If
        Next
    End Sub

    <Extension()>
    Public Function ToXNamespace(ns As String) As XNamespace
        ' Only the names "xmlns" and "atom" are known; any other prefix throws
        ' NotImplementedException with a message from the literals.
        Select Case ns
            Case "xmlns"
                Return XNamespace.Xmlns
            Case "atom"
                Return XNamespace.Get("http://www.w3.org/2005/Atom")
            Case Else
                Throw New NotImplementedException(String.Format(ValmeZo.Language.Literals.NotKnownNamespaceParameterBetweenQuotes, ns))
        End Select
    End Function

    <Extension()>
    Public Function ToXName(name As String) As XName
        ' "atom:link" gives the Atom namespace plus "link". Only the text between the first and
        ' second colon becomes the local name, and an unknown prefix throws from ToXNamespace.
        If name.Contains(":") Then
            Dim nameSpacePart As String = name.Split(":").First
            name = name.Split(":").ElementAt(1)
            Return nameSpacePart.ToXNamespace() + name
        Else
            Return XName.Get(name)
        End If
    End Function

    <Extension()>
    Public Function AddCurlyBrackets(text As String) As String
        Return "{" + text + "}"
    End Function

    <Extension()>
    Public Function RemoveCurlyBrackets(text As String) As String
        ' The text is trimmed first, and only one outer pair of braces is removed, so "{ a }"
        ' gives " a " and "{{a}}" gives "{a}".
        text = text.TrimAllWhitespace()
        If (text.StartsWith("{") And text.EndsWith("}")) Then
            text = text.Substring(1, text.Length - 2)
        End If
        Return text
    End Function

    <Extension()>
    Public Function ToValidJavascriptName(identifier As String) As String
        Return identifier.Replace("-", "_")
    End Function

    <Extension()>
    Public Function ToComment(text As String, lang As GeneratorLanguages) As String
        ' Only VisualBasic and TypeScript are supported; any other language throws
        ' NotExpectedException. The marker plus a space goes to Tabulado as the prefix.
        Dim commentChar As String
        If lang = GeneratorLanguages.VisualBasic Then
            commentChar = "'"
        ElseIf lang = GeneratorLanguages.TypeScript Then
            commentChar = "//"
        Else
            Throw New NotExpectedException()
        End If
        Return text.Tabulado($"{commentChar} ")
    End Function

    <Extension()>
    Public Function ToCommentTitle(title As String, lang As GeneratorLanguages) As String
        ' The banner from ToCommentTitle(title) is turned into comment lines, preceded by one
        ' empty line and followed by two.
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine()
        sb.AppendLine(ToComment(title.ToCommentTitle(), lang))
        sb.AppendLine()
        sb.AppendLine()
        Return sb.ToString()
    End Function


    <Extension()>
    Public Function ToVbCommentTitle(title As String) As String
        Return title.ToCommentTitle(GeneratorLanguages.VisualBasic)
    End Function

    <Extension()>
    Public Function AddNamespace(code As String, ns As String) As String
        ' The code goes through TabuladoTalCual between the Namespace and End Namespace lines,
        ' with an empty line on each side.
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine(($"Namespace {ns}").NoTranslate())
        sb.AppendLine()
        sb.AppendLine(code.TabuladoTalCual)
        sb.AppendLine()
        sb.AppendLine("End Namespace")
        Return sb.ToString()
    End Function


    <Extension()>
    Public Function ToJavascriptCommentTitle(title As String) As String
        Return title.ToCommentTitle(GeneratorLanguages.TypeScript)
    End Function

    <Extension()>
    Public Function ToCommentTitle(title As String) As String
        ' The title is framed as "-- title --" between two dash lines of the same length, after
        ' three empty lines and before one. Example: "Datos" gives "-- Datos --" with eleven
        ' dashes above and below.
        title = "-- " & title & " --"
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine()
        sb.AppendLine()
        sb.AppendLine()
        sb.AppendLine(New String("-"c, title.Length))
        sb.AppendLine(title)
        sb.AppendLine(New String("-"c, title.Length))
        sb.AppendLine()
        Return sb.ToString()
    End Function

    <Extension()>
    Public Function IsAttribute(key As String, item As CommonAttributeNames)
        ' The enum member's name is compared with EsEquivalente.
        Return key.EsEquivalente(item.ToString())
    End Function
    <Extension()>
    Public Function IsAttribute(key As String, items As IEnumerable(Of CommonAttributeNames))
        ' Returns True as soon as one member matches; an empty list gives False.
        For Each item In items
            If key.IsAttribute(item) Then Return True
        Next
        Return False
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToSerializedHttpResponseMessage(Of T)(obj As T) As HttpResponseMessage
        ' The object is serialized with SydadexSerialize and sent as plain text with 200 OK.
        Return obj.SydadexSerialize().ToHttpResponseMessage(MimeType.TextPlain, HttpStatusCode.OK)
    End Function


    <Runtime.CompilerServices.Extension>
    Public Function ToHttpResponseMessage(text As String, Optional statusCode As HttpStatusCode = HttpStatusCode.OK) As HttpResponseMessage
        ' These overloads default to 200 OK, unlike ToTextResponse and ToJsonTextResponse, which
        ' default to 202 Accepted.
        Return text.ToHttpResponseMessage(MimeType.TextPlain, statusCode)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToHttpResponseMessage(text As String, contentType As MimeType, Optional statusCode As HttpStatusCode = HttpStatusCode.OK) As HttpResponseMessage
        Return text.ToStringContent(contentType).ToHttpResponseMessage(statusCode)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToHtmlResponse(text As String) As HttpResponseMessage
        Return text.ToHttpResponseMessage(MimeType.TextHtml, HttpStatusCode.OK)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToJsResponse(text As String) As HttpResponseMessage
        Return text.ToHttpResponseMessage(MimeType.TextJavaScript, HttpStatusCode.OK)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToCssResponse(text As String) As HttpResponseMessage
        Return text.ToHttpResponseMessage(MimeType.TextCss, HttpStatusCode.OK)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToHttpResponseMessage(content As StringContent, statusCode As HttpStatusCode) As HttpResponseMessage
        Return New HttpResponseMessage With {.Content = content, .StatusCode = statusCode}
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function IsFirstLetterCapitalized(text As String) As Boolean
        ' Nothing and empty give False; otherwise only the first character is tested with
        ' Char.IsUpper.
        Return Not text.IsNullOrEmpty AndAlso text.First.IsUpperCase
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function CapitalizeFirstLetter(text As String) As String
        ' Nothing, empty and already-capitalized text are returned as they are; ToUpper applies
        ' the current culture.
        If text.IsNullOrEmpty OrElse text.IsFirstLetterCapitalized Then Return text
        Return text.Left(1).ToUpper & text.Substring(1)
    End Function


    <System.Runtime.CompilerServices.Extension()>
    Public Function IsUpperCase(inputChar As Char) As Boolean
        Return Char.IsUpper(inputChar)
    End Function

    <Extension()>
    Public Function TranslationHash(text As String) As String
        ' Keeps only the first four characters of the MD5 text.
        Return text.MD5.Left(4)
    End Function

    <Extension()>
    Public Function TryToVersion(versionText As String) As Version
        If versionText Is Nothing Then Return Nothing
        ' For text with hyphens, only the part after the last hyphen is tried. So "release-1.2.3"
        ' gives 1.2.3, while "1.2.3-beta" gives Nothing because "beta" has a single part.
        If versionText.Contains("-") Then Return versionText.Split("-"c).Last.TryToVersion
        Dim versionParts = versionText.EmptyIfNull().Split("."c)
        ' Parses only when IsBetween accepts the count of dot-separated parts and the first part
        ' is numeric, so a single number such as "5" gives Nothing. Version.Parse errors also give
        ' Nothing.
        If versionParts.Count.IsBetween(2, 4) AndAlso versionParts.First.IsNumericString Then
            Return [Try](Function() Version.Parse(versionText), Nothing)
        Else
            Return Nothing
        End If

    End Function

    <Extension()>
    Public Function ToCommandLineString(arguments As IEnumerable(Of String)) As String
        ' Arguments containing a space are wrapped in double quotes, and arguments are separated
        ' by two spaces.
        Return arguments.
            Select(Function(arg) If(arg.Contains(" "), arg.EntrecomillaDoble(), arg)).
            Join("  ")
    End Function

    'Infiere un pattern a partir de un formato dado. 
    '{0} D 'My value'
    '{1} S 'My Value 2'
    <Extension()>
    Public Function InferPattern(pattern As String) As String
        ' Replaces the content of each brace pair with its position counted from 0, so "{nombre}
        ' tiene {edad:N0}" becomes "{0} tiene {1}"; names and format specifiers are both dropped.
        ' A "{" inside braces or a "}" outside them throws NotExpectedException, so escaped "{{"
        ' braces are not supported.
        Return PatternDic.GetOrAdd(pattern, Function(s)
                                                Dim result As New System.Text.StringBuilder
                                                Dim i As Integer = 0
                                                Dim inCurlyBrackets As Boolean = False
                                                For Each c In pattern
                                                    If (Not inCurlyBrackets) Or c = "}" Then result.Append(c)
                                                    If (inCurlyBrackets And c = "{") Then Throw New NotExpectedException
                                                    If (Not inCurlyBrackets And c = "}") Then Throw New NotExpectedException
                                                    If c = "{" Then
                                                        result.Append(i)
                                                        i += 1
                                                        inCurlyBrackets = True
                                                    ElseIf c = "}" Then
                                                        inCurlyBrackets = False
                                                    End If
                                                Next
                                                Return result.ToString
                                            End Function)
    End Function

    <Extension>
    Public Function StringFormat(pattern As String, ParamArray args() As Object) As String
        Return String.Format(pattern, args)
    End Function

    <Extension>
    Public Function InferFormat(pattern As String, ParamArray args() As Object) As String
        ' Arguments are matched by position, not by name: "{nombre} tiene {edad}" with "Ana" and
        ' 30 gives "Ana tiene 30".
        Return String.Format(pattern.InferPattern(), args)
    End Function

    <Extension>
    Public Function ContainsSubstring(text As String, search As String) As Boolean
        ' Nothing text gives False; String.IndexOf(String) is culture-sensitive.
        Return text IsNot Nothing AndAlso text.IndexOf(search) >= 0
    End Function

    <Extension>
    Public Function ContainsSubstring(text As String, search As IEnumerable(Of String)) As Boolean
        ' Returns True at the first string found; an empty list gives False.
        For Each v In search
            If text.ContainsSubstring(v) Then Return True
        Next
        Return False
    End Function

    <Extension>
    Public Function ToFormat(stringFormat As String) As IFormat
        If stringFormat Is Nothing Then Return Nothing
        If stringFormat.IsEmpty Then Return New BasicFormat With {.FormatType = BasicFormatTypes.TextWithoutFormat}
        Dim numericPart = stringFormat.Substring(1)
        Dim numberOfDecimals As Integer = 0
        If Integer.TryParse(numericPart, numberOfDecimals) Then
            Dim firstChar = stringFormat.First
            Select Case firstChar
                Case "N"c
                    Return New NumberFormat With {.NumberOfDecimals = numberOfDecimals}
                Case "F"c
                    Return New NumberFormat With {.NumberOfDecimals = numberOfDecimals, .ShowThousandsSeparator = False}
                Case "C"c
                    Return New CurrencyFormat With {.NumberOfDecimals = numberOfDecimals}
                Case "P"c
                    Return New PercentageFormat With {.NumberOfDecimals = numberOfDecimals}
                Case "E"c
                    Return New ScientificFormat With {.NumberOfDecimals = numberOfDecimals}
                Case Else
                    Return New CustomFormat With {.StringFormat = stringFormat} 'Estamos dentro del caso en que podemos tener un formato que se repita muchas veces y deba ser definido temporalmente de alguna forma el formato
            End Select
        ElseIf stringFormat = "d'.'hh':'mm':'ss" Then
            Return New DurationFormat
        ElseIf DateTimeFormat.KnownDateTimeFormats.Contains(stringFormat) Then
            Return New DateTimeFormat With {.StringFormat = stringFormat}
        Else
            Return New CustomFormat With {.StringFormat = stringFormat}
        End If
    End Function


    <Extension()>
    Public Function ToFileLocations(paths As IEnumerable(Of String), drive As IDrive) As IEnumerable(Of IFileLocation)
        Return paths.Select(Function(path) drive.CreateFileLocation(path))
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function OperationWithCustomName(sydadexSql As String) As OperationsWithCustomName?
        For Each op As OperationsWithCustomName In GetType(OperationsWithCustomName).GetEnumerationValues()
            Dim pattern As String = op.GetEnumAttributeOnce(Of PatternAttribute)().Pattern
            If sydadexSql.UnFormat(pattern).IsNotNullOrEmpty Then
                Return op
            End If
        Next
        Return Nothing
    End Function


    <System.Runtime.CompilerServices.Extension()>
    Public Function ReplaceForAsterisk(text As String) As String
        ' The length is kept, so the masked text still shows how long the original was.
        If text Is Nothing Then Return Nothing
        Return New String("*"c, text.Length)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function Hide(txt As String, hideText As String) As String
        Return txt.Hide({hideText})
    End Function

    <Extension>
    Public Function RemoveLine(txt As String, pattern As String) As String
        Return txt.Lineas.Where(Function(line) Not line.MatchWildCards(pattern)).JoinLines()
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function Hide(txt As String, hideTexts As IEnumerable(Of String)) As String
        For Each v In hideTexts.EmptyIfNull.SkipNulls
            txt = txt.Replace(v, v.ReplaceForAsterisk)
        Next
        Return txt
    End Function


    ''' <summary>
    ''' A partir de un texto con intervalos de caracteres hexadecimales separados por comas
    ''' devuelve un Array con los valores de los caracteres
    ''' </summary>
    ''' <param name="txt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function CharsHexRange(txt As String) As Char()
        ' Each integer from HexRange becomes a Char through Convert.ToChar.
        Return txt.HexRange.Select(Function(c) Convert.ToChar(c)).ToArray
    End Function

    <Extension()>
    Public Function HexRange(txt As String) As IEnumerable(Of Integer)
        ' A text with commas is handled item by item and the results are concatenated. For a
        ' single item, both bounds go through HexToInteger, and ExtensionesDeDouble.Range is asked
        ' for end minus start plus one values from start. An item without a dash uses the same
        ' piece as both bounds, giving one value.
        Dim parts = txt.Split(",")
        If parts.Count = 1 Then
            Dim startPos As Integer = txt.Split("-").First.TrimAllWhitespace.HexToInteger
            Return ExtensionesDeDouble.Range(txt.Split("-").Last().TrimAllWhitespace.HexToInteger() - startPos + 1, startPos)
        Else
            Return parts.SelectMany(Function(i) i.HexRange)
        End If
    End Function

    <Extension()>
    Public Function RemoveInvalidSQS(txt As String) As String
        Return txt.RemoveInvalidChars(SqsValidChars.CharsHexRange())
    End Function

    <Extension()>
    Public Function RemoveInvalidChars(txt As String, validChars As IEnumerable(Of Char)) As String
        Return New String(txt.ToCharArray().Select(Function(c) If(validChars.Contains(c), c, "*"c)).ToArray)
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function ReplaceNumeral(text As String, value As String) As String
        ' Every "#" is replaced, not only the first.
        Return text.Replace("#", value)
    End Function

    <Extension()>
    Public Function EnUnaLineaSinGuids(cadena As String) As String
        Dim result As New Text.StringBuilder
        Dim grupo As Text.StringBuilder = Nothing
        Dim primerArgumento As Boolean
        Dim enGrupo As Boolean
        For Each c In cadena
            If c = "["c Then
                enGrupo = True
                grupo = New Text.StringBuilder
            ElseIf (enGrupo And c = "]"c) Then
                If primerArgumento Then
                    result.Append(grupo.ToString.EncorchetaSiToca)
                    primerArgumento = False
                Else
                    result.Append(grupo.ToString.Encorcheta())
                End If
                enGrupo = False
            ElseIf c = "|"c Then
                primerArgumento = True
            ElseIf enGrupo And Not primerArgumento Then
                grupo.Append(c)
            ElseIf Not primerArgumento Then
                result.Append(c)
            End If
        Next
        Return result.ToString.EnUnaLinea
    End Function

    <Extension()>
    Public Function ToMailAddress(mailAddress As String, Optional displayName As String = Nothing) As MailAddress
        ' Nothing, empty or blank addresses give Nothing. An address that MailAddress cannot parse
        ' throws FormatException, and a blank display name is ignored.
        If (mailAddress.IsNullOrEmptyOrSpaces) Then Return Nothing
        If (displayName.IsNullOrEmptyOrSpaces) Then
            Return New MailAddress(mailAddress)
        Else
            Return New MailAddress(mailAddress, displayName)
        End If
    End Function

    <Extension()>
    Public Function ToHttpMethod(Http As String) As HttpMethod
        ' The name is upper-cased first, so "post" maps to HttpMethod.Post; an unknown name
        ' creates a new HttpMethod with the upper-cased text.
        Http = Http.ToUpper
        Select Case Http
            Case "POST" : Return HttpMethod.Post
            Case "PUT" : Return HttpMethod.Put
            Case "DELETE" : Return HttpMethod.Delete
            Case "GET" : Return HttpMethod.Get
            Case Else : Return New HttpMethod(Http)
        End Select
    End Function

    <Extension()>
    Public Function ToScalar(text As String, scalarType As ScalarDataType) As Object
        ' Numbers use Double.Parse with the current culture and throw on bad text. Booleans are
        ' True only for "true", "yes" or "1" in any case, and False for anything else. Dates go
        ' through ToDate, and Text or unknown types return the text.
        If scalarType = ScalarDataType.Number Then
            Return Double.Parse(text)
        Else
            Select Case scalarType
                Case ScalarDataType.Text
                    Return text
                Case ScalarDataType.Date
                    Return text.ToDate
                Case ScalarDataType.Boolean
                    Return text.ToLower.IsIn({"true", "yes", "1"})
                Case Else
                    Return text
            End Select
        End If
    End Function

    <Extension()>
    Public Function ToScalar(text As String, scalarType As ScalarDataType?) As Object
        ' Without a type, the text is returned unchanged.
        If scalarType.HasValue Then
            Return text.ToScalar(scalarType.Value)
        Else
            Return text
        End If

    End Function

    <Extension()>
    Public Function ToExpression(text As String, scalarType As ScalarDataType?) As IExpression
        ' The converted value is serialized and parsed again, so the expression carries the
        ' value's type rather than the raw text.
        Return SydadexConvert.SydadexSerialize(text.ToScalar(scalarType)).ToExpression()
    End Function

    ''' <summary>
    ''' A partir del path de una url devuelve las partes de que formen el path (quitando el nombre de la acción y
    ''' los nombres del path)dando el f
    ''' </summary>
    ''' <param name="path"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function GetUrlParts(path As String) As List(Of String)
        path = path.ToWebSlashes().TrimSlashes().TrimAllWhitespace()
        If path.IsEmpty Then Return New List(Of String)
        Return path.Split("/").SkipEmpties.ToList
    End Function

    <Extension()>
    Public Function LogToHtml(log As String) As XElement

        ' Each log line becomes a span followed by <br/>, and lines containing "ERROR" in any case
        ' are shown red and bold.
        Dim result As XElement = <code/>
        result.Add(New XAttribute("style", "line-height:1.3;font-size: 16px"))
        With result
            For Each line In log.Lineas
                Dim sp As XElement = <span/>
                sp.AddText(line)
                If line.ToUpper.Contains("ERROR") Then
                    sp.AddAttribute("style", "color:red;font-weight: bold;")
                End If
                .Add(sp)
                .Add(<br/>)
            Next
        End With
        Return result
    End Function

    <Extension()>
    Public Function Tab4(text As String) As String
        Return text.Tabulado("    ")
    End Function

    <Extension()>
    Public Function Tab4TalCual(text As String) As String
        Return text.TabuladoTalCual.TabuladoTalCual
    End Function

    <Extension()>
    Public Function ToExpressionWithGuids(sydadexSql As String, cat As ICommonCatalog) As IExpression
        ' The expression is parsed with the catalog, rewritten by SydadexSqlWithGuids and parsed
        ' again with the same catalog.
        Return sydadexSql.ToExpression(cat).SydadexSqlWithGuids.ToExpression(cat)
    End Function

    <Extension>
    Public Function TrimEndString(text As String, trimString As String) As String
        ' Removes one trailing occurrence, compared ordinally with Equals: ("a.txt.txt", ".txt")
        ' gives "a.txt". Text that is Nothing or empty, an empty trimString, and text shorter than
        ' trimString are returned as they are.
        If trimString.IsNullOrEmpty OrElse text.IsNullOrEmpty OrElse text.Length < trimString.Length Then Return text
        Dim pos = (text.Length - trimString.Length)
        If text.Substring(pos).Equals(trimString) Then
            Return text.Substring(0, pos)
        Else
            Return text
        End If
    End Function

    <Extension>
    Public Function TrimEmptyLines(text As String)
        ' Every line loses its trailing whitespace and ends with a line break, the last line
        ' included; no line is removed.
        Dim sb As New System.Text.StringBuilder
        For Each line In text.Lineas
            sb.AppendLine(line.TrimEndWhitespaces)
        Next
        Return sb.ToString()
    End Function


    <Extension>
    Public Function LookLikeAPath(text As String) As Boolean
        ' Requires a single line with at least two slashes once backslashes count as slashes:
        ' "a/b" fails, while "/a/b" and "C:\a\b" pass.
        Return text.LinesCount = 1 AndAlso text.ReplaceWindowsSlashesForWebSlashes.CountCharacter("/"c) > 1
    End Function

    <Extension>
    Public Function FullSqlType(columnType As String, maxLength As Integer, numericPrecision As Integer, numericScale As Integer) As String
        ' The SqlDbType comes from the column type name, and the overload below builds the text.
        Dim tipo = columnType.ToSqlDbDatatype
        Return FullSqlType(columnType, tipo, maxLength, numericPrecision, numericScale)
    End Function

    <Extension>
    Public Function FullSqlType(columnType As String, tipo As SqlDbType, maxLength As Integer, numericPrecision As Integer, numericScale As Integer) As String
        ' A decimal with precision gives "(precision,scale)". A varying type longer than 8000 or
        ' with length -1 gives "(MAX)". Character and binary types with a non-zero length give
        ' "(length)". A decimal without precision falls back to "(18,10)", and any other type is
        ' returned bare. Examples: ("nvarchar", -1) gives "nvarchar(MAX)", ("decimal", 10, 2)
        ' gives "decimal(10,2)", and "int" stays "int".
        Dim decimalTypes As SqlDbType() = {System.Data.SqlDbType.Decimal}
        Dim fixedcharTypes As SqlDbType() = {System.Data.SqlDbType.Binary, System.Data.SqlDbType.[Char], System.Data.SqlDbType.NChar}
        Dim varyingTypes As SqlDbType() = {System.Data.SqlDbType.VarBinary, System.Data.SqlDbType.VarChar, System.Data.SqlDbType.NVarChar}
        Dim cadenas As IEnumerable(Of SqlDbType) = fixedcharTypes.Concat(varyingTypes)
        Dim esMax As Boolean = varyingTypes.Contains(tipo) And
            (maxLength > 8000 Or maxLength = -1)

        If decimalTypes.Contains(tipo) And numericPrecision <> 0 Then
            Return $"{columnType}({numericPrecision},{numericScale})"
        ElseIf esMax Then
            Return $"{columnType}(MAX)"
        ElseIf cadenas.Contains(tipo) AndAlso maxLength <> 0 Then
            Return $"{columnType}({maxLength})"
        Else
            'Estamos dentro de los no parametrizables
            If decimalTypes.Contains(tipo) Then
                Return $"{columnType}(18,10)"
            Else
                Return columnType
            End If

        End If
    End Function

    <Extension()>
    Public Function FreeSqlToSydadexSql(sql As String) As String
        ' Backticks inside the SQL are doubled so the text can sit between backticks: "a`b"
        ' becomes "SQL `a``b`".
        Return $"SQL `{sql.Replace("`", "``")}`"
    End Function

    <Extension>
    Public Function AddFinalPointIfMissing(text As String) As String
        ' Non-empty text is trimmed and gets a "." unless it already ends in ".", "?" or "!".
        ' Nothing and "" are returned as they are.
        If Not text.IsNullOrEmpty Then
            text = text.TrimAllWhitespace
            If Not text.EndsWith(".") And Not text.Last.IsIn("?!") Then
                text &= "."c
            End If
        End If
        Return text
    End Function

    <Extension()>
    Public Function OrderAs(items As IEnumerable(Of String), ordered As List(Of String)) As IEnumerable(Of String)
        ' Items found in ordered come first, in that list's order (False sorts before True), and
        ' the rest follow alphabetically. Example: ordered {"b","a"} with items {"c","a","b","d"}
        ' gives b, a, c, d.
        Return items.OrderBy(Function(item) Not ordered.Contains(item)).ThenBy(Function(item) ordered.IndexOf(item)).ThenBy(Function(item) item)
    End Function

    <Extension()>
    Public Function EncryptWithYamlHeader(text As String, password As String) As String
        Dim encrytpedText As String = text.Encrypt(password)
        Dim result As New System.Text.StringBuilder
        result.AppendLine("---")
        result.AppendLine($"{"IsEncrypted"}: {True.SydadexSerialize}")
        result.AppendLine("---")
        result.AppendLine()
        Dim maxChars = 120
        Dim paso = -1
        While (encrytpedText.Length > maxChars)
            result.AppendLine(encrytpedText.Left(maxChars))
            encrytpedText = encrytpedText.Substring(maxChars)
            maxChars += paso
            If maxChars = 20 Or maxChars = 120 Then paso = -paso
        End While
        result.AppendLine(encrytpedText)
        Return result.ToString
    End Function

    <Extension()>
    Public Function YamlValue(Of T)(yamlHeader As String, key As String) As T
        ' Parses the header with YamlHeaderToYamlDictionary on every call and reads key through
        ' ExtensionesDeDictionary.Get.
        Return ExtensionesDeDictionary.Get(Of T)(yamlHeader.YamlHeaderToYamlDictionary, key)
    End Function

    <Extension()>
    Public Function IsEncrypted(yamlHeader As String) As Boolean
        Return yamlHeader.YamlValue(Of Boolean)("IsEncrypted")
    End Function


    <Extension()>
    Public Function ExecuteQuery(sydadexSQL As String, engine As EngineContext) As DataTable
        ' Text that does not parse to a query throws InvalidCastException from ToSydadexConsulta
        ' before anything runs.
        Return sydadexSQL.ToSydadexConsulta.Execute(engine)
    End Function

    <Extension()>
    Public Function CamelCase(text As String) As String
        ' Removes odd characters, title-cases, splits into words, concatenates them and filters
        ' through OnlyBase62Chars. So "hola mundo" becomes "HolaMundo" when the filters leave
        ' those letters, and words written entirely in capitals keep their case through
        ' ToTitleCase.
        Return String.Concat(text.RemoveWeirdChars.ToTitleCase.Words).OnlyBase62Chars
    End Function

    <Extension()>
    Public Function TryToDate(txtDate As String) As Date?
        ' Any failure in ToDate gives Nothing.
        Try
            Return txtDate.ToDate
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    <Extension()>
    Public Function JsonToXml(json As String) As XDocument
        Return json.ToJsonElement.ToXML()
    End Function

    <Extension()>
    Public Function ToJsonElement(json As String) As JsonElement
        Return json.JsonDeserialize(Of JsonElement)()
    End Function

    <Extension()>
    Public Function JsonDeserializeOf(json As String, t As Type) As Object
        ' Calls the generic JsonDeserialize with a runtime type through reflection. GetMethod
        ' looks the method up by name alone, so JsonDeserialize must remain the only method with
        ' that name in this module, or the lookup becomes ambiguous.
        Return GetType(ExtensionesDeString).GetMethod("JsonDeserialize").
            MakeGenericMethod(New Type() {t}).
            InvokeStaticFunction(Of Object)({json})
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function JsonDeserialize(Of T)(json As String) As T
        ' Passing Nothing as options applies the System.Text.Json defaults, so property names
        ' match case-sensitively.
        Return JsonSerializer.Deserialize(Of T)(json, DirectCast(Nothing, JsonSerializerOptions))
    End Function

    ''' <summary>
    ''' Convierte un texto en un Json en el DataSet equivalente
    ''' </summary>
    ''' <param name="json"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function JsonToDataset(json As String) As DataSet
        Return json.JsonToXml.InferDataset()
    End Function
    ''' <summary>
    ''' Convierte un string Json en un objeto, empleando el equivalente de tipos de .Net Json
    ''' </summary>
    ''' <param name="json"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function JsonSydadexDeserialize(Of T)(json As String) As T
        ' The JSON is turned into plain .NET values by ToNetType first, and CreateFrom then builds
        ' T from them.
        Dim element As JsonElement = json.ToJsonElement()
        Dim net As Object = element.ToNetType()
        Return CType(Sydadex.Sql.ExtensionesDeType.CreateFrom(GetType(T), net, Nothing), T)
    End Function

    <Extension()> Public Function TryJsonDeserialize(Of T)(json As String) As T
        ' Any failure gives Nothing, which for a value type T is its default value.
        Return [Try](Function() JsonDeserialize(Of T)(json), Nothing)
    End Function

    ''' <summary>
    ''' Transforma un texto Json en un objeto ObjectDictionary. Si ocurre una excepción
    ''' devuele Nothong
    ''' </summary>
    ''' <param name="json"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function TryJsonToDictionary(json As String) As ObjectDictionary
        ' Any failure in JsonDeserializeDictionary gives Nothing.
        Return [Try](Function() JsonDeserializeDictionary(json), Nothing)
    End Function


    <Extension()>
    Public Function JsonToDictionary(json As String) As ObjectDictionary
        Return json.JsonDeserializeDictionary()
    End Function

    <Extension()>
    Public Function JsonDeserializeDictionary(json As String) As ObjectDictionary
        ' DirectCast throws InvalidCastException unless Clean returns an ObjectDictionary for this
        ' JSON.
        Return DirectCast(json.ToJsonElement().Clean(), ObjectDictionary)
    End Function

    <Extension()>
    Public Function TryToJsonElement(json As String) As JsonElement
        ' On failure the result is Nothing, which for the JsonElement structure is the default
        ' value, whose ValueKind is Undefined.
        Return [Try](Function() json.JsonDeserialize(Of JsonElement)(), Nothing)
    End Function

    ''' <summary>
    ''' De ninguna forma el texto será traducido por el sistema
    ''' de traducción automática.
    ''' Todos los textos que sean comprobados por código y serían invisibles al compilador
    ''' deberían de ser tratados así.
    ''' Devuelve el propio parámetro.
    ''' </summary>
    ''' <param name="txt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Function NoTranslate(txt As String) As String
        Return txt
    End Function

    <Extension()>
    Public Function ToTimeZone(tz As String) As TimeZoneInfo
        Return Statics.IanaTimeZone.GetTimeZone(tz)
    End Function

    <Extension()>
    Public Function JwtWebTokenEmail(accessToken As String) As String
        Dim payload = JsonWebTokens.GetPayload(accessToken)
        ' Reads one claim from the payload returned by GetPayload; a missing payload or claim
        ' gives Nothing.
        Return CStr(payload?.GetIfExists("email"))
    End Function

    <Extension()>
    Public Function JwtWebTokenName(accessToken As String) As String
        Dim payload = JsonWebTokens.GetPayload(accessToken)
        Return CStr(payload?.GetIfExists("name"))
    End Function

    <Extension()>
    Public Function JwtWebTokenUserName(accessToken As String) As String
        Dim payload = JsonWebTokens.GetPayload(accessToken)
        ' Falls back to the user_id claim when there is no username claim.
        Dim r = payload?.GetIfExists("username")
        If r Is Nothing Then
            Return CStr(payload?.GetIfExists("user_id"))
        Else
            Return CStr(r)
        End If
    End Function

    <Extension()>
    Public Function JwtWebTokenPicture(accessToken As String) As String
        Dim payload = JsonWebTokens.GetPayload(accessToken)
        Return CStr(payload?.GetIfExists("picture"))
    End Function

    <Extension()>
    Public Function JwtWebTokenTokenUse(accessToken As String) As String
        Dim payload = JsonWebTokens.GetPayload(accessToken)
        Return CStr(payload?.GetIfExists("token_use"))
    End Function

    <Extension()>
    Public Function JwtWebTokenIssuer(accessToken As String) As String
        Dim payload = JsonWebTokens.GetPayload(accessToken)
        Return CStr(payload?.GetIfExists("iss"))
    End Function

    ''' <summary>
    ''' Devuelve las coincidencias encontradas para una expresión regular en el string
    ''' </summary>
    ''' <param name="txt"></param>
    ''' <param name="regEx"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function RegExMatches(txt As String, regEx As String) As MatchCollection
        Return Text.RegularExpressions.Regex.Matches(txt, regEx)
    End Function

    <Extension()>
    Public Function RegExReplace(txt As String, regularExpression As String, evaluator As System.Text.RegularExpressions.MatchEvaluator) As String
        ' A new Regex with default options is built on every call.
        Dim regex As New Regex(regularExpression)
        Return regex.Replace(txt, evaluator)

    End Function


    <Extension()>
    Public Function IsValidFilenamePattern(filename As String) As Boolean
        ' Rejects only Nothing, empty names and names containing "/", "\" or ":"; IsValidFilename
        ' below also requires IsFileNameOk.
        If filename.IsNullOrEmpty Then Return False
        If filename.ContainsAny("/\:") Then Return False
        Return True
    End Function

    <Extension()>
    Public Function IsValidFilename(filename As String) As Boolean
        If filename.IsNullOrEmpty Then Return False
        If filename.ContainsAny("/\:") Then Return False
        Return filename.IsFileNameOk
    End Function


    <Extension()>
    Public Function FindFilesInfo(filename As String) As List(Of FileInfo)
        ' Handles three cases. Text that is not a valid bare name but is an acceptable full path
        ' gives a one-element list from IfExists. A bare name without "/", "\" or ":" is searched
        ' in the PATH directories and, when configured, in the Github visible directories, with
        ' duplicates removed. Anything else gives an empty list.
        If Not filename.IsValidFilename And filename.IsFullFileNameOk Then
            Return {filename.ToFileInfo(Nothing).IfExists}.ToList()
        ElseIf Not filename.ContainsAny("/\:") Then
            Dim result As List(Of FileInfo) = Files.FindFilesInPathVariableDirectories(filename).ToList()
            If SydadexDirectories.Github IsNot Nothing Then
                result.AddRange(SydadexDirectories.Github.FindFilesInVisibleDirectories(filename))
            End If
            Return result.DistinctFiles().ToList()
        Else
            Return New List(Of FileInfo)
        End If
    End Function

    <Extension()>
    Public Function FindFileInfo(filename As String) As FileInfo
        ' A name found in several places counts as not found; only a single match is returned.
        Dim l As List(Of FileInfo) = filename.FindFilesInfo
        If l.Count = 1 Then Return l.Single Else Return Nothing
    End Function

    <Extension()>
    Public Function TranslateEnglishToSpanish(text As String) As String
        Return Statics.Translate.TranslateText(text, Languages.Spanish, Languages.English)
    End Function

    <Extension()>
    Public Function TryDecrypt(text As String, Optional password As String = Nothing) As String
        Return [Try](Function() text.Decrypt(password), Nothing)
    End Function

    ''' <summary>
    ''' Devuelve el objeto Json con el que comienza el texto, o Nothing si no comienza por uno
    ''' </summary>
    ''' <param name="text"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function JsonHeader(text As String) As String
        ' Counts braces from the first "{" of the trimmed text and returns everything up to the
        ' brace that brings the depth back to zero: '{"a":{"b":1}} resto' gives '{"a":{"b":1}}'.
        ' Text that does not start with "{", or never closes, gives Nothing.
        Dim trimmed = text?.TrimAllWhitespace
        If Not trimmed.IsNullOrEmpty And trimmed.Left(1) = "{" Then
            Dim sb As New System.Text.StringBuilder
            Dim level As Integer = 0
            For Each c In trimmed
                sb.Append(c)
                If c = "{" Then level += 1
                If c = "}" Then level -= 1
                If level = 0 Then Return sb.ToString
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Devuelve el texto que sigue al objeto Json con el que comienza el texto
    ''' </summary>
    ''' <param name="text"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function RemoveJsonHeader(text As String) As String
        ' Uses the same brace counting as JsonHeader but collects only what comes after the
        ' closing brace: '{"a":1} resto' gives " resto". When there is no header, or it never
        ' closes, the original text is returned untrimmed.
        Dim trimmed = text?.TrimAllWhitespace
        If Not trimmed.IsNullOrEmpty And trimmed.Left(1) = "{" Then
            Dim sb As System.Text.StringBuilder = Nothing
            Dim level As Integer = 0
            For Each c In trimmed
                If sb IsNot Nothing Then
                    sb.Append(c)
                Else
                    If c = "{" Then level += 1
                    If c = "}" Then level -= 1
                    If level = 0 Then sb = New System.Text.StringBuilder
                End If
            Next
            If sb IsNot Nothing Then Return sb.ToString
        End If
        Return text
    End Function

    <Extension()>
    Public Function ToDxFormat(format As String, Optional currency As String = Nothing) As Dictionary(Of String, Object)
        ' A Nothing format gives Nothing. For a CurrencyFormat, the currency code is added, with
        ' "EUR" when none is given.
        Dim f = format?.ToFormat
        Dim result = f?.ToDxFormat
        If TypeOf f Is CurrencyFormat Then
            result.Add("currency", currency.IfIsNull("EUR"))
        End If
        Return result
    End Function

    <Extension()>
    Public Function ToDxFormat(typeName As String, precision As Integer?) As Dictionary(Of String, Object)
        ' precision is added only when present and not negative.
        Dim result As New Dictionary(Of String, Object) From {{"type", typeName}}
        If precision.HasValue AndAlso precision.Value >= 0 Then
            result.Add("precision", precision.Value)
        End If
        Return result
    End Function

    <Extension()>
    Public Function AddCssStyle(style As String, propName As String, value As String) As String
        ' A missing value leaves style unchanged; otherwise the property is appended with ";" as
        ' separator: ("color: red", "font-weight", "bold") gives "color: red;font-weight: bold".
        If value.IsNullOrEmpty Then Return style
        If style.IsNullOrEmpty Then Return $"{propName}: {value}"
        Return $"{style};{propName}: {value}"
    End Function

    ''' <summary>
    ''' Devuelve los nombres de las variables entre llaves de un patrón
    ''' </summary>
    ''' <param name="pattern"></param>
    ''' <returns></returns>
    <Extension()>
    Public Iterator Function InferVariables(pattern As String) As IEnumerable(Of String)
        ' Lazy iterator yielding the text between each "{" and the next "}": "{a} y {b:N2}" yields
        ' "a" and "b:N2". Unlike InferPattern, format specifiers stay in the names.
        Dim sb As System.Text.StringBuilder = Nothing
        For Each c In pattern
            If c = "}" Then
                Yield sb.ToString
                sb = Nothing
            ElseIf sb IsNot Nothing Then
                sb.Append(c)
            ElseIf c = "{" Then
                sb = New System.Text.StringBuilder
            End If
        Next
    End Function


End Module
