Imports System.Net
Imports System.Net.Http
Imports Sydadex.Sql
''' <summary>
''' Segmento de una ruta
''' </summary>
Public Class RouteSegment

    ''' <summary>
    ''' Creates a new instance of <see cref="RouteSegment"/>
    ''' </summary>
    ''' <param name="segment">Segmento a representar</param>
    ''' <exception cref="RouteException">Si el formato no es correcto</exception>
    Public Sub New(segment As String)

        Me.Segment = segment
        ' The code below treats these as 1-based positions, with 0 meaning the brace is absent.
        ' For "a{id}b", "{" is 2 and "}" is 5, giving Prefix "a", Param "id" and Sufix "b".
        Dim OpenIndex = segment.FindString("{")
        Dim CloseIndex = segment.FindString("}")

        ' A segment with only one of the two braces is rejected, as is "}" placed before "{".
        If OpenIndex <> 0 Or CloseIndex <> 0 Then
            If OpenIndex = 0 Or CloseIndex = 0 Then Throw New RouteException(Me)
            If OpenIndex > CloseIndex Then Throw New RouteException(Me)

            Me.Prefix = Me.Segment.Left(OpenIndex - 1)
            Me.Sufix = Me.Segment.Substring(CloseIndex)
            Me.Param = segment.Substring(OpenIndex, CloseIndex - OpenIndex - 1)

            ' Only one parameter per segment is allowed, so any brace left after the first pair is
            ' a format error.
            If Me.Sufix.Contains("{") Then Throw New RouteException(Me)
            If Me.Sufix.Contains("}") Then Throw New RouteException(Me)
        End If
    End Sub

    Public Shared Widening Operator CType(p1 As RouteSegment) As String
        Return p1.Segment
    End Operator

    Public Shared Widening Operator CType(p1 As String) As RouteSegment
        Return New RouteSegment(p1)
    End Operator

    Public Overrides Function ToString() As String
        Return Me.Segment
    End Function

    ''' <summary>
    ''' Segmento de la ruta
    ''' </summary>
    Friend ReadOnly Segment As String

    ''' <summary>
    ''' Texto del segmento si usa un parámetro
    ''' </summary>
    Friend ReadOnly Prefix As String

    ''' <summary>
    ''' Texto del segmento si usa un parámetro
    ''' </summary>
    Friend ReadOnly Sufix As String

    ''' <summary>
    ''' Parámetro del segmento si tiene
    ''' </summary>
    Friend ReadOnly Param As String

    ''' <summary>
    ''' Indica si es el segmento asterisco
    ''' </summary>
    ''' <returns></returns>
    Public Function IsAll() As Boolean
        ' "*" matches any single segment.
        Return Me.Segment = "*"
    End Function

    Public Function Match(segmentPath As String) As Boolean
        If Me.IsAll Then Return True
        ' A segment without a parameter must equal the path segment exactly.
        If Me.Param Is Nothing Then Return Me.Segment = segmentPath
        Return Me.GetParamValue(segmentPath) IsNot Nothing
    End Function

    Public Function GetParamValue(segmentPath As String) As String

        If Me.Param Is Nothing Then Return Nothing
        If Not segmentPath.StartsWith(Me.Prefix) Then Return Nothing
        If Not segmentPath.EndsWith(Me.Sufix) Then Return Nothing

        Dim ParamLenght = segmentPath.Length - Me.Prefix.Length - Me.Sufix.Length

        ' An empty parameter value does not match. With Prefix "a" and Sufix "b", the path "ab"
        ' gives length 0, so it returns Nothing.
        If ParamLenght <= 0 Then Return Nothing

        GetParamValue = segmentPath.Substring(Me.Prefix.Length, ParamLenght)

    End Function


End Class
''' <summary>
''' Enrutador Web
''' </summary>
''' <remarks></remarks>
Public Class SiteRouter
    ''' <summary>
    ''' Directorio raíz
    ''' </summary>
    Friend ReadOnly Directory As System.IO.DirectoryInfo

    Private _Properties As IBindingProperties
    Public ReadOnly Property Properties As IBindingProperties
        Get
            Return Me._Properties
        End Get
    End Property


    Public Property RoutesReloadedCount As Integer = 0

    Private _Routes As List(Of RouteFile)
    ''' <summary>
    ''' Rutas. Se cargan si no estaban cargadas
    ''' </summary>
    Friend ReadOnly Property Routes As List(Of RouteFile)
        Get
            ' Routes load lazily on first use. Setting _Routes to Nothing forces a full rescan,
            ' which is counted in RoutesReloadedCount.
            If _Routes Is Nothing Then
                Me.RoutesReloadedCount += 1
                Dim RouteList As New List(Of RouteFile)
                ' Only visible web directories are scanned. Within each one, routes are added in
                ' order: cxml, md, html, then resource directories.
                For Each Directorio In Me.Directory.AllVisibleDirectories.Where(Function(d) d.IsWebDirectory())
                    'Carga de archivos cxml
                    For Each Archivo In Directorio.GetFilesAllDirectories("*.cxml")
                        Dim Route As RouteFile = Archivo.GetRoute
                        If Route IsNot Nothing Then RouteList.Add(Route)
                    Next
                    'Carga de archivos md
                    For Each Archivo In Directorio.GetFilesAllDirectories("*.md")
                        Dim Route As RouteFile = Archivo.GetRoute
                        If Route IsNot Nothing Then RouteList.Add(Route)
                    Next
                    'Carga de archivos html
                    For Each Archivo In Directorio.GetFilesAllDirectories("*.html")
                        Dim Route As RouteFile = Archivo.GetRoute
                        If Route IsNot Nothing Then RouteList.Add(Route)
                    Next
                    'Carga de archivos binarios
                    For Each Carpeta In Directorio.ResourcesDirectories()
                        Dim Route As RouteFile = Carpeta.ConfigFile.GetRoute
                        If Route IsNot Nothing Then RouteList.Add(Route)
                    Next
                Next

                ' OrderBy is a stable sort. Routes with fewer parameters come first, so TupleMatch
                ' prefers literal routes; ties keep the load order.
                Me._Routes = RouteList.OrderBy(Function(r) r.ParamCount).ToList
            End If
            Return Me._Routes
        End Get
    End Property
#Region "Constructors"


    ''' <summary>
    ''' Obtiene un nuevo enrutador para el directorio indicado
    ''' </summary>
    ''' <remarks>No invoca la carga de las rutas</remarks>
    Public Sub New(dir As System.IO.DirectoryInfo)
        Me.New(New BindingConfiguration(dir))
    End Sub

    ''' <summary>
    ''' Obtiene un nuevo enrutador para el directorio indicado
    ''' </summary>
    ''' <remarks>No invoca la carga de las rutas</remarks>
    Public Sub New(config As BindingConfiguration)
        Me.Directory = ExtensionesDeObject_Sql.ConvertTo(Of System.IO.DirectoryInfo)(config.Location.Localizator, Nothing)
        Me._Properties = config?.Properties

    End Sub

#End Region
    ''' <summary>
    ''' Obtiene la respuesta para la petición actual
    ''' </summary>
    Public Function GetResponse(req As ServerRequest, Optional retry As Boolean = True) As HttpResponseMessage

        Dim Req_CurrentUser As AuthenticatedUser = req.CurrentUser

        ' Every request must carry a user object, even when its mode requires no authentication.
        If Req_CurrentUser Is Nothing Then Throw New NotImplementedException
        Dim Req_RequestedUri As Uri = req.RequestedUri
        Dim DefaultPath As String = Me.Properties?.TryCast(Of SiteBindingProperties)?.IndexDocument

        ' A directory URI is served through the index document when the site defines one.
        If Req_RequestedUri.IsDirectoryUri AndAlso DefaultPath IsNot Nothing Then
            Req_RequestedUri = Req_RequestedUri.CombineUrl(DefaultPath)
        End If

        Dim AbsolutePath As String = Req_RequestedUri.GetAbsolutePath
        Dim Matched = Me.TupleMatch(AbsolutePath)
        Dim Route = Matched?.Item1
        Dim Parameters = Matched?.Item2

        ' On a miss, the cached routes are dropped and the lookup runs once more, so new or
        ' changed files are found. retry:=False stops any further recursion.
        If Route Is Nothing And retry Then

            _Routes = Nothing

            Return Me.GetResponse(req, retry:=False)

        End If

        If Route Is Nothing Then

            Return HttpStatusCode.NotFound.ToHttpResponseMessage(Nothing)

        End If

        ' Authorization is checked only after a route matches. CurrentServer and AuthorizationTime
        ' are set only when access is granted.
        If Me.IsAuthorized(Route, Req_CurrentUser) Then

            req.CurrentServer = Me
            req.AuthorizationTime = Date.Now

            Return Route.GetResponse(req, Parameters)

        Else

            Return HttpStatusCode.Unauthorized.ToHttpResponseMessage(String.Format(Language.Literals.UnauthorizedAccessParameter, Req_CurrentUser.Username))

        End If

    End Function

    Public Function IsAuthorized(path As String, user As AuthenticatedUser) As Boolean
        Dim Matched = Me.TupleMatch(path)
        Dim Route = Matched?.Item1
        If Route Is Nothing Then Return False
        Return Me.IsAuthorized(Route, user)
    End Function

    Friend Function TupleMatch(path As String) As Tuple(Of RouteFile, StringDictionary(Of String))

        ' Routes whose file has changed are skipped. A lookup that finds only stale routes returns
        ' Nothing, which triggers the reload in GetResponse.
        Dim Matches = Me.Routes.EmptyIfNull.[Select](Function(route) New With {.route = route, .dic = route.MatchDictionary(path)}).Where(
            Function(a) a.dic IsNot Nothing AndAlso a.route.FileHasChanged = False)
        Dim Matched = Matches.[Select](Function(a) New Tuple(Of RouteFile, StringDictionary(Of String))(a.route, a.dic)).FirstOrDefault
        If Matched Is Nothing Then Return Nothing
        If Matched.Item1.FileHasChanged Then Return Nothing 'Muy pocas veces hay que buscarlo
        Return Matched

    End Function

    Private Function IsAuthorized(route As RouteFile, user As AuthenticatedUser) As Boolean
        ' Mode Ninguno grants access to every route. Any other mode needs read access on the
        ' route's handler.
        If user.Mode = SydadexAuthenticationMode.None Then Return True
        Return user.IsAuthorized(route.Handler, AccessType.R)
    End Function

    ''' <summary>
    ''' Obtiene las rutas autorizadas
    ''' </summary>
    Public Function AuthorizedRoutes(user As AuthenticatedUser) As IEnumerable(Of RouteFile)
        ' The result is lazy: authorization is evaluated each time it is enumerated.
        Return Me.Routes.EmptyIfNull.Where(Function(routeFile) Me.IsAuthorized(routeFile, user))
    End Function

    ''' <summary>
    ''' Obtiene el archivo asociado a la ruta
    ''' </summary>
    ''' <param name="path">Ruta a buscar. Es relativa al directorio. No se debe incluir barra inicial</param>
    Public Function GetRoute(path As PathString) As RouteFile

        Return ExtensionesDeRoute.GetRoute(Me.Routes, path)

    End Function

    Friend Function GetEngine(req As ServerRequest) As EngineContext
        ' Returns Nothing when no route matches the path.
        Dim File = Me.GetRoute(req.Path)
        Dim dic = File?.MatchDictionary(req.Path)
        Return File?.GetEngine(req, dic)
    End Function

    ''' <summary>
    ''' Indica si existe un elemento con la ruta indicada
    ''' </summary>
    Public Function Exists(path As PathString) As Boolean
        Dim Ruta = Me.GetRoute(path)
        If Ruta Is Nothing Then Return False
        ' A normal route exists just by matching. A resource directory route exists only if the
        ' requested file is actually inside that directory.
        If Not Ruta.IsResourcesDirectory Then Return True
        Dim Creator As New CmlResourceHttpContentCreator(Ruta.Handler.Directory, Ruta.Route)
        Return Creator.File(path).Exists

    End Function

    ''' <summary>
    ''' Yields only concrete paths: route options with interpolation variables or "*" are skipped.
    ''' </summary>
    Public Iterator Function ParameterlessRoutes() As IEnumerable(Of PathString)
        For Each RutaInstalado In Me.Routes
            For Each ruta In RutaInstalado.ToString.ToRouteString.RouteOptions
                If ruta.ToString.StringInterpolationVariablesNames.Count <> 0 Then Continue For
                If ruta.ToString.Contains("*") Then Continue For
                Yield ("/" & ruta.ToString).ToPathString
            Next
        Next
    End Function



End Class
