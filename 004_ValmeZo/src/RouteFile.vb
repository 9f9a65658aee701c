' Maps route patterns to handler files and turns matching requests into HTTP responses. Setting
' Route on a RouteFile expands the pattern into RouteOptions, which MatchDictionary tries in order
' to pull parameters from a path. GetRouteResponse then takes the cached ContentDocument (built
' from the handler file's type) and, except for resource directories, an engine context loaded
' with layered variables, and asks the document for the response. RouteString does the parsing:
' square brackets mark optional tails that become separate options, and Segments splits one option
' on slashes with {name} parameters. Route must be set before matching and Handler before building
' engines or content.
Imports Crono.Sql
Imports ValmeZo.Language

''' <summary>
''' Una lógica a partir de una ruta
''' </summary>
Public Class RouteFile
    Implements ICmlHeader

    ''' <summary>
    ''' Only filled by the Route setter, so matching needs Route to have been assigned first.
    ''' </summary>
    Private RouteOptions As List(Of RouteString)

    Public Const RouteKey As String = "route"
    Public Const AuthKey As String = "Auth"
    Dim _Route As RouteString

    Public Property Variables As ExpressionDictionary Implements ICmlHeader.Variables

    Public Property OptionalVariables As ExpressionDictionary Implements ICmlHeader.OptionalVariables

    Public Property Auth As List(Of Authorization) Implements ICmlHeader.Auth

    Public Property Template As ComponentsLocation Implements ICmlHeader.Template

    Public Property IsWebDirectory As Boolean Implements ICmlHeader.IsWebDirectory

    Public Property IsResourcesDirectory As Boolean Implements ICmlHeader.IsResourcesDirectory

    Public ReadOnly Property ParamCount As Integer
        Get
            Return Route.ParamCount
        End Get
    End Property

    Public Property RouteFileExpression As IExpression
    Public Property RouteDirectoryExpression As IExpression

    Dim _Handler As IO.FileInfo
    Dim HandlerText As String
#Region "Constructores"
    Public Sub New()
    End Sub
#End Region
    '      <route>/prueba.html</route>
    '    <auth>/admin/lobby.html</auth>
    '  <template url='/Templates/Basic.html'/>

    Public Sub AutoRoute(file As IO.FileInfo)
        ' The route becomes the path of a same-named .html file in the handler's directory, taken
        ' relative to its web directory; a handler Intro.md yields a route ending in Intro.html.
        Dim md5html = file.Directory.Combine(file.NameWithoutExtension & ".html")
        Route = file.WebDirectory.RelativePath(md5html)
        Handler = file
    End Sub

#Region "RouteString"
    Public Property Route As RouteString Implements ICmlHeader.Route
        Get
            Return _Route
        End Get
        Set(value As RouteString)
            _Route = value
            ' RouteOptions is recomputed on every assignment so matching always follows the
            ' current pattern.
            RouteOptions = Route.RouteOptions.ToList
        End Set
    End Property

#End Region

    Public Property Handler As IO.FileInfo
        Get
            Return _Handler
        End Get
        Set(value As IO.FileInfo)
            _Handler = value
            ' The path expressions and the text snapshot are taken here; FileHasChanged compares
            ' against this snapshot.
            RouteFileExpression = CronoConvert.CreateExpression(value?.FullName)
            RouteDirectoryExpression = CronoConvert.CreateExpression(value?.Directory.FullName)
            HandlerText = value.TryReadAllText
        End Set
    End Property

    Public Function Matches(path As PathString) As Boolean
        Return MatchDictionary(path) IsNot Nothing
    End Function

    Public Function MatchDictionary(path As PathString) As StringDictionary(Of String)
        ' Options are tried in list order and the first non-Nothing dictionary wins; Nothing means
        ' no option matched.
        For Each now As RouteString In RouteOptions
            Dim possibleMatch = now.MatchDictionary(path)
            If possibleMatch IsNot Nothing Then
                Return possibleMatch
            End If
        Next
        Return Nothing
    End Function

    Public Function FileHasChanged() As Boolean
        ' Refresh updates the FileInfo before its content is read again. The snapshot is only
        ' replaced when Handler is assigned, so once this returns True it stays True until then.
        Handler.Refresh()
        Return Handler.TryReadAllTextFast <> HandlerText
    End Function

    Public Function GetEngine(req As ServerRequest, dic As StringDictionary(Of String)) As EngineContext
        Dim handlerFile = Handler

        If handlerFile Is Nothing Then
            Throw New RouteException(Language.Literals.CannotCreateEngineUndefinedHandlerFile)
        End If

        ' Each call builds a new engine from the handler file. The request is attached and the
        ' variable sets are then added in this fixed order.
        Dim eng As EngineContext = handlerFile.EngineContext(Nothing)

        req.EngineCreationTime = Date.Now  'statistics and performance
        eng.CurrentRequest = req

        req.EngineVariablesAddedTime = Date.Now  'statistics and performance
        eng.CurrentComponents = handlerFile.CmlComponentsDictionary

        Dim allOptionalVariables = handlerFile.AllOptionalVariables
        eng.AddVariables(allOptionalVariables)

        eng.AddVariables(req.QueryString.ToExpressionDictionary(allOptionalVariables)) 'QueryStringData has more priority
        eng.AddVariables(req.PostData.GetParameters) ' post message has more priority

        eng.AddVariables(dic) ' query has more priority
        eng.AddVariables(handlerFile.Directory.AllVariables)
        eng.AddVariables(Me.Variables)

        eng.AddVariables(handlerFile.Directory.DataContextVariables)
        eng.AddVariables(handlerFile.DataContextVariables)

        ' The three Crono$ variables are added last and expose the handler's path, its directory
        ' and the requested URL.
        eng.AddVariables(New SqlVariable("Crono$RouteFile", RouteFileExpression))
        eng.AddVariables(New SqlVariable("Crono$RouteDirectory", RouteDirectoryExpression))
        eng.AddVariables(New SqlVariable("Crono$Url", CronoConvert.CreateExpression(req.RequestedUri.ToString())))

        Return eng
    End Function

    Public Const RootComponentString As String = "RootComponent"

    ''' <summary>
    ''' Chooses content by handler type: CXML is read as is, markdown becomes a "markdown" element
    ''' pointing at the file, and HTML is parsed as XML. Any other type gives Nothing.
    ''' </summary>
    Private ReadOnly Property CronoXmlElement As ICmlElement
        Get
            Dim handlerFile = Handler
            Dim res As ICmlElement = Nothing

            Dim rootComponentX = handlerFile.FindPropertyInAllHeaderFiles(Of String)(RootComponentString)


            '1 Si és xml, useu-lo 
            '2 Si és html, estalvieu-vos el crono
            If handlerFile.IsCXML Then
                res = handlerFile.ReadCronoXml
            ElseIf handlerFile.IsMarkdown Then
                res = New CmlElement With {.Name = "markdown"}
                res.Attributes = New StringDictionary(Of IExpression)
                res.Attributes.Add("file", Handler.FullName.ToExpression(Of String)())

                If rootComponentX Is Nothing Then
                    ' Markdown without a RootComponent header setting is always wrapped in
                    ' DefaultMarkdownTemplate.
                    rootComponentX = "DefaultMarkdownTemplate"
                End If
            ElseIf handlerFile.IsHtml Then
                ' The HTML without its YAML header must parse as a document (a DOCTYPE may lead it)
                ' of one top-level element.
                res = handlerFile.ReadContentWithoutYamlFast.ToXml.Root.ToCronoXml
            End If

            ' The content becomes the only child of a new element named after the root component;
            ' for example, markdown ends up as DefaultMarkdownTemplate > markdown.
            If rootComponentX IsNot Nothing And res IsNot Nothing Then
                Dim rootComponent = New CmlElement With {.Name = rootComponentX}
                rootComponent.Attributes = New StringDictionary(Of IExpression)
                rootComponent.Items = {res}
                res = rootComponent
            End If

            Return res
        End Get
    End Property

    Dim _ContentDocument As IHttpResponseCreator
    Public ReadOnly Property ContentDocument As IHttpResponseCreator
        Get
            ' Built on first read and cached; assigning Handler later does not clear it.
            If _ContentDocument Is Nothing Then
                Dim cmlElement As ICmlElement = CronoXmlElement
                Dim handlerFile = Handler

                ' Precedence: parsed CML content first, then a resource-directory creator for this
                ' route, then the handler file deserialized as a response creator.
                If cmlElement IsNot Nothing Then
                    _ContentDocument = New CmlHttpContentCreator(cmlElement)
                ElseIf IsResourcesDirectory Then
                    _ContentDocument = New CmlResourceHttpContentCreator(handlerFile.Directory, Route)
                Else
                    _ContentDocument = handlerFile.CronoDeserializeFast(Of IHttpResponseCreator)
                End If
            End If

            Return _ContentDocument
        End Get
    End Property

    Public Class RouteResponse
        Property Engine As EngineContext
        Property ResponseMessage As Net.Http.HttpResponseMessage
    End Class

    ''' <summary>
    ''' A supplied dictionary skips matching and is used as the route parameters. Otherwise the
    ''' request path is matched and the call repeats with the found dictionary. Nothing means the
    ''' route does not match.
    ''' </summary>
    Private Function GetRouteResponse(req As ServerRequest, Optional dic As StringDictionary(Of String) = Nothing) As RouteResponse
        Dim res = New RouteResponse
        If dic IsNot Nothing Then
            Dim cc = ContentDocument

            Dim eng As EngineContext = Nothing
            ' Resource creators receive Nothing as their engine, so no variables are built for
            ' them.
            If Not TypeOf cc Is CmlResourceHttpContentCreator Then
                eng = GetEngine(req, dic)
            End If

            res.Engine = eng
            res.ResponseMessage = cc.GetResponse(req.Path, eng)
            Return res
        ElseIf Matches(req.Path) Then
            Dim newDic As StringDictionary(Of String) = MatchDictionary(req.Path)
            Return GetRouteResponse(req, newDic)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Runs the whole response pipeline and keeps only the engine; calling this and GetResponse
    ''' builds two responses.
    ''' </summary>
    Public Function GetResponseEngine(req As ServerRequest, Optional dic As StringDictionary(Of String) = Nothing) As EngineContext
        Dim resp = GetRouteResponse(req, dic)
        Return resp?.Engine
    End Function

    Public Function GetResponse(req As ServerRequest, Optional dic As StringDictionary(Of String) = Nothing) As Net.Http.HttpResponseMessage
        Return GetRouteResponse(req, dic)?.ResponseMessage
    End Function

    Public Overrides Function ToString() As String
        Return Route.ToString
    End Function

    Public Property IsRoot As Boolean Implements ICmlHeader.IsRoot

    Public Property DataContextVariables As IEnumerable(Of ISydadexConsulta) Implements ICmlHeader.DataContextVariables
End Class

''' <summary>
''' Holds route text. Both implicit conversions let a String be used where a RouteString is expected
''' and back, with Nothing converting to Nothing.
''' </summary>
<StringWidening>
Public Class RouteString
    Private ReadOnly Route As String

    Dim _RouteOptions As List(Of RouteString)

    Public Shared Widening Operator CType(value As RouteString) As String
        If value Is Nothing Then
            Return Nothing
        End If
        Return value.Route
    End Operator

    Public Shared Widening Operator CType(value As String) As RouteString
        Return New RouteString(value)
    End Operator

    ''' <summary>
    ''' Each "[" adds the text read so far as an option, and later characters keep accumulating.
    ''' "/a[/b]/c" gives "/a" and "/a/b/c", and "/a[/b[/c]]" gives "/a", "/a/b" and "/a/b/c".
    ''' Shorter options come first, and the full expansion is always last. An unbalanced bracket
    ''' throws RouteException, and the list is cached.
    ''' </summary>
    Public Function RouteOptions() As IEnumerable(Of RouteString)
        If _RouteOptions Is Nothing Then
            Dim options = New List(Of RouteString)

            Dim braceLevel = 0
            Dim buf As New Text.StringBuilder

            For Each c In Route
                If c = "[" Then
                    options.Add(buf.ToString)
                    braceLevel += 1
                ElseIf c = "]" Then
                    If braceLevel = 0 Then
                        Throw New RouteException(Me)
                    End If
                    braceLevel -= 1
                Else
                    buf.Append(c)
                End If
            Next

            If braceLevel <> 0 Then
                Throw New RouteException(Me)
            End If

            options.Add(buf.ToString)
            _RouteOptions = options
        End If

        Return _RouteOptions
    End Function

    Public Function GetSegmentsIgnoringOptions() As IEnumerable(Of String)
        ' Brackets stay in the text, which is split on both slash kinds with empty pieces dropped.
        Return ToString.Split({"/", "\"}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Dim _Segments As List(Of RouteSegment)

    Public ReadOnly Property Segments As List(Of RouteSegment)
        Get
            ' Parses one option, so brackets are rejected. A separator with nothing before it in
            ' the current segment throws, as do separators inside braces, nested braces, "}"
            ' without "{", "{}" and an unclosed brace. A trailing separator is allowed.
            ' "users/{id}" gives segments "users" and "{id}", with the braces kept for
            ' RouteSegment.
            If _Segments Is Nothing Then
                Dim seg As New List(Of RouteSegment)
                Dim buf As New Text.StringBuilder
                Dim insideBrace As Boolean = False
                For Each c As Char In Route
                    If c = "[" Or c = "]" Then
                        Throw New RouteException(Me)
                    ElseIf c = "/" Or c = "\" Then
                        If buf.ToString = String.Empty Then Throw New RouteException(Me)
                        If insideBrace Then Throw New RouteException(Me)
                        seg.Add(New RouteSegment(buf.ToString))
                        buf = New Text.StringBuilder
                    Else
                        If c = "{" Then
                            If insideBrace Then
                                Throw New RouteException(Me)
                            Else
                                insideBrace = True
                            End If
                        ElseIf c = "}" Then
                            If Not insideBrace Then
                                Throw New RouteException(Me)
                            Else
                                If buf.ToString.Last = "{" Then
                                    Throw New RouteException(Me)
                                End If
                                insideBrace = False
                            End If
                        End If
                        buf.Append(c)
                    End If
                Next

                If insideBrace Then
                    Throw New RouteException(Me)
                End If

                Dim lastBuf = buf.ToString
                If lastBuf <> String.Empty Then
                    seg.Add(New RouteSegment(lastBuf))
                End If
                ' Assigned before the check below, because SegmentAll reads Segments again and
                ' would otherwise rebuild it endlessly.
                _Segments = seg

                ' A catch-all segment is accepted only as the last segment.
                If ContainsAll() AndAlso seg.Last IsNot SegmentAll() Then
                    Throw New RouteException(Me)
                End If
            End If
            Return _Segments
        End Get
    End Property

    Dim _ParamCount As Integer = -1
    Public ReadOnly Property ParamCount As Integer
        Get
            If _ParamCount = -1 Then
                ' Counts parameter segments of the last option, the full expansion of all
                ' bracketed parts; -1 means not yet computed.
                _ParamCount = Me.RouteOptions.Last.Segments.Where(Function(seg) seg.Param IsNot Nothing).Count
            End If
            Return _ParamCount
        End Get
    End Property

    Private Function SegmentAll() As RouteSegment
        Return Segments.Where(Function(s) s.IsAll).FirstOrDefault
    End Function

    Private Function ContainsAll() As Boolean
        Return SegmentAll() IsNot Nothing
    End Function

    Public Sub New(route As String)
        Me.Route = route
    End Sub

    Public Overrides Function ToString() As String
        Return Route
    End Function

    Public Function MatchDictionary(path As PathString) As StringDictionary(Of String)
        ' With optional parts each expanded option is tried, shortest first, and the first match
        ' wins.
        If RouteOptions.Count > 1 Then
            For Each rr In RouteOptions()
                Dim m = rr.MatchDictionary(path)
                If m IsNot Nothing Then
                    Return m
                End If
            Next
            Return Nothing
        End If

        ' Segment counts must be equal unless the route has a catch-all. The loop walks only the
        ' route's segments, so extra path segments are not compared here.
        If path.Segments.Count <> Segments.Count AndAlso Not ContainsAll() Then
            Return Nothing
        End If

        Dim res As New StringDictionary(Of String)
        Dim pos = 0

        For Each s In Segments
            ' The path ran out before the route's segments did, which can only happen with a
            ' catch-all.
            If pos = path.Segments.Count Then
                Return Nothing
            End If

            Dim segment = path.Segments.ElementAt(pos)

            If Not s.Match(segment) Then
                Return Nothing
            End If
            If s.Param IsNot Nothing Then
                ' A repeated parameter name keeps the value from its later segment. The value is
                ' decoded as a path segment is ("Rio%20Tinto" gives "Rio Tinto").
                res.AddOrUpdate(s.Param, Uri.UnescapeDataString(s.GetParamValue(segment)))
            End If
            pos += 1
        Next
        Return res
    End Function

    Public Function Match(path As PathString) As Boolean
        Return MatchDictionary(path) IsNot Nothing
    End Function

    Public Function SelectRouteForParams(params As IEnumerable(Of String)) As RouteString
        ' Returns the first option whose interpolation variable names include every given param
        ' and have the same count; Nothing when none fits.
        Return RouteOptions.Select(Function(opt) New With {.opt = opt, .vars = opt.ToString.StringInterpolationVariablesNames}).Where(Function(a) a.vars.ContainsAll(params) AndAlso a.vars.Count = params.Count).Select(Function(a) a.opt).FirstOrDefault
    End Function

    Public Function ReplaceSegmentSeparator(separator As String) As String
        ' Joins the segments with the given separator; "/a//b\c/" with "." gives "a.b.c".
        Return String.Join(separator, GetSegmentsIgnoringOptions)
    End Function

End Class
