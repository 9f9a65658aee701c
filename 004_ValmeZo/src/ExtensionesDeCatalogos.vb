Imports System.IO
Imports System.Net.Http
Imports Sydadex.Sql
Imports ValmeZo.Language

Public Module ExtensionesDeCatalogos
    <Runtime.CompilerServices.Extension> _
    Public Function EngineContext(ByVal cat As ICommonCatalog) As EngineContext
        ' A new context is built on every call, and the catalog dialect overrides the one in
        ' the user's default parse options.
        Dim po = DefaultParseOptions(cat.User)
        po.SqlDialect = cat.Dialect
        Return New Common.EngineContext() With {.Catalogs = {cat}, .ParseOptions = po}
    End Function
    Public Const GuidUserBusinessItemsFolder As String = "UserBusinessItemsFolder"
    Private ReadOnly CatalogsSelectedLanguage As New Dictionary(Of String, Languages)
    Private ReadOnly CatalogDocumentationFiles As New Dictionary(Of ICommonCatalog, List(Of IFileLocation))
    ''' <summary>
    ''' Devuelve el lenguaje que está seleccionado en el catálogo.
    ''' Por defecto, el lenguaje seleccionado en un catálogo es el lenguaje por defecto de ese catálogo.
    ''' </summary>
    ''' <param name="cat"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()> _
    Public Function GetSelectedLanguage(ByVal cat As ICommonCatalog) As Languages
        ' Selections are kept in a module-wide dictionary keyed by Guid, so catalogs sharing a
        ' Guid share the selection. A catalog with no Guid always reports its default
        ' language.
        If cat.Guid IsNot Nothing AndAlso CatalogsSelectedLanguage.ContainsKey(cat.Guid) Then
            Return CatalogsSelectedLanguage(cat.Guid)
        Else
            Return cat.DefaultLanguage
        End If
    End Function
    Public Event CatalogSelectedLanguageChanged(ByVal cat As ICommonCatalog, ByVal newSelectedLanguage As Languages)
    <Runtime.CompilerServices.Extension> _
    Public Sub SetSelectedLanguage(ByVal cat As ICommonCatalog, ByVal lang As Languages)
        ' Compared with the effective language, so setting the language a catalog already
        ' shows, including its default, stores nothing and raises no event.
        If cat.Guid IsNot Nothing AndAlso lang <> cat.GetSelectedLanguage Then
            SetSelectedCatalogLanguage(cat.Guid, lang)
            RaiseEvent CatalogSelectedLanguageChanged(cat, lang)
        End If
    End Sub

    <Runtime.CompilerServices.Extension()> _
    Friend Sub SetSelectedCatalogLanguage(ByVal catGuid As String, ByVal lang As Languages)
        CatalogsSelectedLanguage(catGuid) = lang
    End Sub
    ''' <summary>
    ''' Devuelve todos los idiomas admitidos en un catálogo
    ''' </summary>
    ''' <param name="cat"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()> _
    Public Function TodosLosIdiomasDelCatalogo(ByVal cat As ICommonCatalog) As IEnumerable(Of Languages)
        ' Except also removes duplicates and keeps first-seen order. Example: default A with
        ' secondary {B, A, None} gives {A, B}.
        Return ({cat.DefaultLanguage}.Concat(cat.SecondaryLanguages.EmptyIfNull)).Except({Languages.SystemLanguage})
    End Function
    <Runtime.CompilerServices.Extension()> _
    Public Function ObjetosQueUsanElParametro(ByVal cat As ICommonCatalog, ByVal param As Parameter) As IEnumerable(Of ICommonBusinessItem)
        Return cat.ObjetosQueUsanElParametro(param.Key)
    End Function
    <Runtime.CompilerServices.Extension()> _
    Public Function ObjetosQueUsanElParametro(ByVal cat As ICommonCatalog, ByVal param As String) As IEnumerable(Of ICommonBusinessItem)
        ' Matching ignores case by upper-casing both sides with the invariant culture, and
        ' items with no Definition are skipped. The result is materialized, so later catalog
        ' changes don't affect it.
        Dim valorMasculas = param.ToUpperInvariant

        Return cat.AllItems _
            .Select(Function(obj) CType(obj, ICommonBusinessItem)) _
            .Where(Function(obj) obj.Definition IsNot Nothing) _
            .Select(Function(obj) New With {.obj = obj, .vars = obj.SqlVariables.Select(Function(v) v.ToUpperInvariant)}) _
            .Where(Function(a) a.vars IsNot Nothing AndAlso a.vars.Contains(valorMasculas)) _
            .Select(Function(a) a.obj) _
            .ToList
    End Function
    <Runtime.CompilerServices.Extension()> _
    Public Function DataSourceEfectivo(ByVal cat As ICommonCatalog) As IDataSource
        Dim res As IDataSource = cat.ActiveDataSource
        If res Is Nothing Then Return Nothing Else Return res.ActualDatasource()
    End Function
    <Runtime.CompilerServices.Extension()> _
    Public Function TranspileSelect(ByVal cat As ICommonCatalog, ByVal sydadexSQL As String) As String
        ' Single throws when the transpiled text yields zero or several statements, so exactly
        ' one statement is accepted.
        Return sydadexSQL.Transpile(cat.EngineContext).Single
    End Function
    ''' <summary>
    ''' Devuelve true si los usuarios anónimos están permitidos (o no restringidos)
    ''' </summary>
    ''' <param name="catalog"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()> _
    Public Function AllowLocalAnonymousConnections(ByVal catalog As ICommonCatalog) As Boolean
        ' Only mode None counts as allowing anonymous connections.
        Return catalog.LocalAuthenticationMode = SydadexAuthenticationMode.None
    End Function
    ''' <summary>
    ''' Ejecuta una consulta contra el catálogo en el servidor
    ''' </summary>
    ''' <param name="catalog"></param>
    ''' <param name="req"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()> _
    Public Function ExecuteQuery(ByVal catalog As ICommonCatalog, ByVal req As SydadexSqlExecutionRequest) As DataTable
        ' Read before the branches but used only on the local path; it resolves the active
        ' source through ActualDatasource.
        Dim ds = catalog.DataSourceEfectivo
        Dim sydadexSql = req.SydadexSql
        If sydadexSql.IsNullOrEmpty Then
            ' An empty or missing query fails first. Every failure here passes through
            ' req.Cancel before being thrown, so the request sees the cancellation whatever
            ' the cause.
            Throw req.Cancel(New NotImplementedException(Literals.TheQueryIsEmpty))
        ElseIf catalog.UsesServerEndPoints Then
            Dim query = New QueryRequest(sydadexSql)
            Dim uri = catalog.ServerEndpoints.DataUrl.ToUri
            Return req.ExecuteQuery(Function() uri.DownloadDataTable(HttpMethod.Post, query.JsonSerialize))
        ElseIf ds Is Nothing Then
            Throw req.Cancel(New NotImplementedException(Literals.DataSourceIsNotInformed))
        ElseIf catalog.AllowLocalAnonymousConnections = False AndAlso req.IsAnonymousRequest Then
            Throw req.Cancel(New AnonymousConnectionsNotAllowedException())
        ElseIf catalog.AllowLocalAnonymousConnections = False AndAlso catalog.IsAuthorized = False Then
            Throw req.Cancel(New CatalogNotAuthorizedException())
        Else
            Return ds.ExecuteQuery(req)
        End If
    End Function
    ''' <summary>
    ''' Devuelve true si el (o los usuarios) están autorizados a usar el catálogo
    ''' </summary>
    ''' <param name="catalog"></param>
    ''' <param name="user"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()> _
    Public Function IsAuthorized(ByVal catalog As ICommonCatalog, ByVal user As AuthenticatedUser) As Boolean
        ' A Nothing user is checked as the anonymous user.
        Return user.AnonymousIfNull.IsAuthorized(catalog)
    End Function
    ''' <summary>
    ''' Devuelve true si el usuario principal del catálogo está autorizado
    ''' </summary>
    ''' <param name="catalog"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()> _
    Public Function IsAuthorized(ByVal catalog As ICommonCatalog) As Boolean
        Return catalog.IsAuthorized(catalog.User)
    End Function
    ''' <summary>
    ''' Ejecuta una instrucción SQL que no devuelve datos en el motor del catálogo, tanto local como remoto
    ''' (por ejemplo, una instrucción SQL como UPDATE, DELETE, CREATE TABLE, etc.)
    ''' No verifica autorizaciones: las instrucciones se ejecutan en la base de datos sin comprobar los permisos del usuario del catálogo
    ''' </summary>
    ''' <param name="catalog"></param>
    ''' <param name="sydadexSQL"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()> _
    Public Function ExecuteNonQuery(ByVal catalog As ICommonCatalog, ByVal sydadexSQL As String) As Integer
        ' Runs on DataSourceEfectivo directly, so there is no server endpoint path and no
        ' anonymous or authorization check.
        Dim ctx = catalog.EngineContext
        Dim rq = New SydadexSqlExecutionRequest(sydadexSQL, ctx)
        Return catalog.DataSourceEfectivo.ExecuteNonQuery(rq).Value
    End Function
    ''' <summary>
    ''' Ejecuta una instrucción Select en el motor del catálogo, tanto local como remoto
    ''' </summary>
    ''' <param name="catalog"></param>
    ''' <param name="sydadexSQL"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()> _
    Public Function ExecuteQuery(ByVal catalog As ICommonCatalog, ByVal sydadexSQL As String) As DataTable
        ' Goes through the request overload, so the same empty-query, endpoint and
        ' authorization rules apply.
        Dim ctx = catalog.EngineContext
        Dim rq = New SydadexSqlExecutionRequest(sydadexSQL, ctx)
        Return catalog.ExecuteQuery(rq)
    End Function
    ''' <summary>
    ''' Devuelae true si el catálogo dado tiene configurados los puntos de conexión
    ''' </summary>
    ''' <param name="cat"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()> _
    Public Function HasServerEndpoints(ByVal cat As ICommonCatalog) As Boolean
        Return cat?.ServerEndpoints IsNot Nothing
    End Function
    ''' <summary>
    ''' Devuelve true si el catálogo dado utiliza los puntos de conexión proporcionados por el servidor para acceder al motor
    ''' </summary>
    ''' <param name="cat"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()> _
    Public Function UsesServerEndPoints(ByVal cat As ICommonCatalog) As Boolean
        ' A catalog with its own DataSource never uses the server endpoints, even when
        ' ConnectionMode asks for them and endpoints are configured.
        Return cat.HasServerEndpoints AndAlso cat.ConnectionMode = ConnectionMode.UseServerEndPoints AndAlso cat.DataSource Is Nothing
    End Function
    ''' <summary>
    ''' Devuelve el Uri a usar para enviar a ejecutar comandos SQL al servidor
    ''' </summary>
    ''' <param name="catalog"></param>
    ''' <param name="sydadexSql"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()> _
    Public Function GetSqlUrl(ByVal catalog As ICommonCatalog, ByVal sydadexSql As String) As Uri
        If catalog Is Nothing Then Return Nothing
        If catalog.UsesServerEndPoints Then
            ' Whitespace is removed before Zip, and the compressed text fills the {0}
            ' placeholder of SqlUrl. Returns Nothing whenever the catalog is not using server
            ' endpoints.
            Return String.Format(catalog.ServerEndpoints.SqlUrl, sydadexSql.TrimAllWhitespace.Zip).ToUri
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Devuelve el Uri a usar para enviar a ejecuar consultas al servidor
    ''' </summary>
    ''' <param name="catalog"></param>
    ''' <param name="sydadexSql"></param>
    ''' <param name="schemaMode"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()> _
    Public Function GetDataUrl(ByVal catalog As ICommonCatalog, ByVal sydadexSql As String, ByVal schemaMode As SchemaMode) As Uri
        Dim urlFormat As String
        ' Unlike GetSqlUrl, this requires ServerEndpoints to be set and does not strip
        ' whitespace before Zip.
        Dim endpoints = catalog.ServerEndpoints
        If schemaMode = SchemaMode.Both Then
            urlFormat = endpoints.DataUrl
        ElseIf schemaMode = SchemaMode.OnlyData Then
            urlFormat = endpoints.DataWithoutSchematUrl
        Else
            urlFormat = endpoints.SchemaUrl
        End If
        Return String.Format(urlFormat, sydadexSql.Zip).ToUri
    End Function
    ''' <summary>
    ''' Devuelve el esquema resultante de hacer un SELECT en este catálogo
    ''' </summary>
    ''' <param name="catalog"></param>
    ''' <param name="sydadexSQL"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()> _
    Public Function GetSchema(ByVal catalog As ICommonCatalog, ByVal sydadexSQL As String) As DataTable
        Dim ds = catalog.ActiveDataSource
        Dim res As DataTable
        ' Uses ActiveDataSource directly rather than DataSourceEfectivo, and none of the
        ' authorization checks of ExecuteQuery run here. With no endpoints in use and no
        ' active source, a NotImplementedException is thrown.
        If catalog.UsesServerEndPoints Then
            res = catalog.GetDataUrl(sydadexSQL, SchemaMode.OnlySchema).DownloadDataTable(HttpMethod.Get, Nothing)
        ElseIf ds Is Nothing Then
            Throw New NotImplementedException
        Else
            Dim sql = catalog.TranspileSelect(sydadexSQL)
            res = ds.GetSchema(sql)
        End If
        Return res
    End Function
    ''' <summary>
    ''' Fuente de datos a usar realmente para lanzar un SELECT sobre el catálogo, bien la fuente de ese catálogo
    ''' o bien la fuente de la primera tabla de conexión personalizada
    ''' </summary>
    ''' <param name="cat"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()> _
    Public Function ActiveDataSource(ByVal cat As ICommonCatalog) As IDataSource
        If cat Is Nothing Then
            Return Nothing
        ElseIf cat.ConnectionMode = ConnectionMode.UseServerEndPoints OrElse cat.CustomConnection Is Nothing Then
            Return cat.DataSource
        Else
            Return cat.CustomConnection
        End If
    End Function
    <Runtime.CompilerServices.Extension()> _
    Public Function SelectStmFor(ByVal cat As ICommonCatalog, ByVal sql As String) As SelectStm
        Dim nomcat = cat.Name.EncorchetaSiToca
        ' The expression is wrapped in iif() and selected from the whole catalog, so a
        ' condition can be checked as a complete SELECT. Example: "x > 1" becomes "SELECT
        ' iif(x > 1) FROM DATABASE " followed by the catalog name as EncorchetaSiToca returns
        ' it.
        Dim selectString = String.Format("SELECT iif({0}) FROM DATABASE {1}", sql, nomcat)
        Return cat.ParseSingleSelect(selectString)
    End Function
    <Runtime.CompilerServices.Extension()> _
    Public Function VerificarSql(ByVal cat As ICommonCatalog, ByVal expr As IExpression) As Boolean
        If expr Is Nothing Then Return True
        Return cat.VerifySql(expr.SydadexSql).ResultType = ExecutionResultType.Correct
    End Function
    <Runtime.CompilerServices.Extension()> _
    Public Function VerifySql(ByVal cat As ICommonCatalog, ByVal sql As String) As ExecutionResult
        ' An empty or whitespace-only expression is treated as correct.
        If String.IsNullOrWhiteSpace(sql) Then
            Return New ExecutionResult(String.Empty, ExecutionResultType.Correct)
        End If

        Try
            Dim se As SelectStm = cat.SelectStmFor(sql)
            cat.TranspileSingle(se.SydadexSql)
        Catch ex As Exception
            Return New ExecutionResult(ex.Message, ExecutionResultType.Error)
        End Try

        Return New ExecutionResult(String.Empty, ExecutionResultType.Correct)
    End Function
    ''' <summary>
    ''' Verifica un nombre y una definición de objeto
    ''' </summary>
    ''' <param name="cat"></param>
    ''' <param name="biName"></param>
    ''' <param name="sql"></param>
    ''' <returns></returns>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function VerifyObjectNameAndSql(ByVal cat As ICommonCatalog, ByVal biName As String, ByVal sql As String) As ExecutionResult
        Dim res As ExecutionResult = Nothing
        ' Checks run in this order and stop at the first failure: empty name, empty
        ' definition, definition over 1000 characters, then the SQL check. Neither string may
        ' be Nothing, since Trim is called on both.
        If biName.Trim.IsNullOrEmptyOrSpaces Then
            Return New ExecutionResult(Literals.BusinessItemEmptyNameMessage, ExecutionResultType.Error)
        ElseIf String.IsNullOrEmpty(sql.Trim) Then
            Return New ExecutionResult(Literals.BusinessItemEmptyDefinitionMessage, ExecutionResultType.Error)
        ElseIf sql.Length > 1000 Then
            Return New ExecutionResult(Literals.BusinessItemDefinitionTooLongMessage, ExecutionResultType.Error)
        Else
            res = cat.VerifySql(sql)
            If res.ResultType <> ExecutionResultType.Correct Then
                Return res
            Else
                ' The caller gets the generic correct message rather than the empty one from
                ' VerifySql.
                Return New ExecutionResult(Literals.CorrectElement, ExecutionResultType.Correct)
            End If
        End If
    End Function
    <Runtime.CompilerServices.Extension()> _
    Public Function CentralTablesWithPathTo(ByVal cat As ICommonCatalog, ByVal tableToFind As ITable) As IEnumerable(Of ITable)
        ' A central table counts when it is the same instance as the table sought or has at
        ' least one join path to it.
        Return cat.CentralTables.Where(Function(t) t Is tableToFind OrElse t.JoinsWithPathTo(tableToFind).FirstOrDefault IsNot Nothing)
    End Function
    <Runtime.CompilerServices.Extension()> _
    Public Sub OpenCatalogDocumentation(ByVal cat As ICommonCatalog)
        ' A documentation URL takes precedence; a file is generated only when no URL is set.
        If cat.DocumentationUrl IsNot Nothing Then
            cat.DocumentationUrl.Start()
            Return
        End If

        Dim file = cat.GenerateDocumentationFile
        If file IsNot Nothing Then
            file.Start()
        End If
    End Sub
    <Runtime.CompilerServices.Extension()> _
    Public Sub DiscardNotUsedTranslations(ByVal cat As ICommonCatalog)
        ' Items are processed in parallel, and each iteration touches only that item's own
        ' name and translations.
        Parallel.ForEach(cat.AllItems, Sub(bi As IBusinessItem)
                                           Dim bii = CType(bi, ICommonBusinessItem)
                                           ' Iterates a copy so entries can be removed from
                                           ' Translations while looping.
                                           For Each tr In bii.Translations.EmptyIfNull.ToList
                                               ' A translation in the default language replaces the
                                               ' item's name and is then dropped. Translations in
                                               ' languages the catalog no longer lists are dropped
                                               ' too.
                                               If tr.Language = cat.DefaultLanguage Then
                                                   bii.Name = tr.Translate
                                                   bii.Translations?.Remove(tr)
                                               ElseIf Not cat.SecondaryLanguages.EmptyIfNull.Contains(tr.Language) Then
                                                   bii.Translations?.Remove(tr)
                                               End If
                                           Next
                                       End Sub)
    End Sub
    <Runtime.CompilerServices.Extension()> _
    Public Function GetBusinessItemByName(ByVal cat As ICommonCatalog, ByVal name As String) As ICommonBusinessItem
        Return cat.AllBusinessItems _
           .Where(Function(b) b.Name = name) _
           .FirstOrDefault
    End Function

    <Runtime.CompilerServices.Extension()> _
    Public Function IsDocumentationConfigured(ByVal cat As ICommonCatalog) As Boolean
        Return cat.DocumentationLocation IsNot Nothing
    End Function

    ''' <summary>
    ''' Devuelve una lista de archivos de documentación caché
    ''' </summary>
    ''' <param name="cat"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()> _
    Private Function DocumentationFiles(ByVal cat As ICommonCatalog) As List(Of IFileLocation)
        ' The cached list is the same instance callers add to and remove from, so it must stay
        ' the one stored in the dictionary. It is built once per catalog object and reused
        ' until ClearDocumentationFiles removes it.
        If CatalogDocumentationFiles.ContainsKey(cat) Then
            Return CatalogDocumentationFiles(cat)
        ElseIf cat.IsDocumentationConfigured Then
            Try
                ' Materialized once so the guid test for each file doesn't enumerate the items
                ' again.
                Dim bis = cat.AllItems.ToList
                Dim res = cat.DocumentationLocation _
                    .GetFilesTopDirectory(FileExtensions.md) _
                    .Select(Function(file) New With {
                        .file = file,
                        .guid = file.GuidOfDocumentationItem
                    }) _
                    .Where(Function(t) t.guid = cat.Guid OrElse bis.Any(Function(b) b.Guid = t.guid)) _
                    .Select(Function(t) t.file) _
                    .ToList

                CatalogDocumentationFiles.Add(cat, res)
                Return res
            Catch ex As Exception
                ' On failure nothing is cached, so the next call scans the folder again;
                ' meanwhile the caller gets an empty list.
                ExcepcionSilenciosa(ex)
            End Try
        End If

        ' This fresh list is not cached, so anything callers add to it is lost.
        Return New List(Of IFileLocation)
    End Function
    ''' <summary>
    ''' Devuelve el fichero de documentación asociado a un componente
    ''' </summary>
    ''' <param name="cat"></param>
    ''' <param name="doc"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()> _
    Public Function DocumentationFileOf(ByVal cat As ICommonCatalog, ByVal doc As IDocumentableTreeItem) As IFileLocation
        Dim loaded = LoadedDocumentationFileOf(cat, doc)
        If loaded IsNot Nothing Then
            Return loaded
        ElseIf cat.IsDocumentationConfigured Then
            Return ActualDocumentationFileOf(cat, doc)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Devuelve el fichero de documentación "visible" asociado a un componente (aunque este no exista)
    ''' </summary>
    ''' <param name="cat"></param>
    ''' <param name="doc"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()> _
    Private Function LoadedDocumentationFileOf(ByVal cat As ICommonCatalog, ByVal doc As IDocumentableTreeItem) As IFileLocation
        ' Looks only in the cached list and does not check that the file still exists.
        Return cat.DocumentationFiles.FirstOrDefault(Function(file) file.GuidOfDocumentationItem = doc.Guid)
    End Function
    ''' <summary>
    ''' Devuelve el fichero de documentación "autorizada" asociado a un componente (aunque este no exista)
    ''' </summary>
    ''' <param name="cat"></param>
    ''' <param name="doc"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()> _
    Private Function ActualDocumentationFileOf(ByVal cat As ICommonCatalog, ByVal doc As IDocumentableTreeItem) As IFileLocation
        Return cat.DocumentationLocation.Combine(doc.DocumentationFileName, FileExtensions.md)
    End Function
    ''' <summary>
    ''' Devuelve true si el componente actual tiene un fichero de documentación asociado
    ''' </summary>
    ''' <param name="cat"></param>
    ''' <param name="doc"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()> _
    Public Function HasDocumentationFile(ByVal cat As ICommonCatalog, ByVal doc As IDocumentableTreeItem) As Boolean
        Return cat.LoadedDocumentationFileOf(doc) IsNot Nothing
    End Function
    ''' <summary>
    ''' Devuelve true si en este momento el componente tiene un archivo de documentación
    ''' </summary>
    ''' <param name="cat"></param>
    ''' <param name="doc"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()> _
    Public Function HasDocumentationFileNow(ByVal cat As ICommonCatalog, ByVal doc As IDocumentableTreeItem) As Boolean
        ' A loaded file takes precedence here, so existence is checked on that file rather
        ' than on the configured location.
        Dim newFile = cat.DocumentationFileOf(doc)
        'Si existe un archivo de documentación "oficial" para el objeto
        Dim exists = newFile IsNot Nothing AndAlso newFile.Exists
        Dim loadedFile = cat.LoadedDocumentationFileOf(doc)

        ' Brings the cached list in line with the disk: a file found on disk is added, and a
        ' cached entry whose file is gone is removed.
        If exists AndAlso loadedFile Is Nothing Then
            cat.DocumentationFiles.Add(newFile)
        ElseIf Not exists AndAlso loadedFile IsNot Nothing Then
            cat.DocumentationFiles.Remove(loadedFile)
        End If

        Return exists
    End Function
    ''' <summary>
    ''' Escribe el texto de la documentación del objeto dado
    ''' </summary>
    ''' <param name="cat"></param>
    ''' <param name="doc"></param>
    ''' <param name="documentation"></param>
    <Runtime.CompilerServices.Extension()> _
    Public Sub WriteDocumentationFor(ByVal cat As ICommonCatalog, ByVal doc As IDocumentableTreeItem, ByVal documentation As String)
        Dim file = cat.DocumentationFileOf(doc)

        ' Nothing is written when no file is loaded and no documentation location is
        ' configured.
        If file IsNot Nothing Then
            Dim newFile = cat.ActualDocumentationFileOf(doc)

            ' Whitespace-only text counts as empty: the item's file is deleted from both its
            ' loaded and its configured location, then from the parents.
            If documentation.EmptyIfNull.TrimAllWhitespace.IsNullOrEmpty Then
                cat.DeleteDocumentationFile(file)
                cat.DeleteDocumentationFile(newFile)
                cat.DeleteParentDocumentationIfNeeded(doc)
            Else
                ' Text is always written to the configured location. A file loaded from
                ' elsewhere is deleted afterwards, so the documentation moves rather than
                ' being duplicated.
                newFile.WriteText(documentation)
                If Not newFile.IsSameLocation(file) Then
                    cat.DeleteDocumentationFile(file)
                End If
                If Not cat.DocumentationFiles.Contains(newFile) Then
                    cat.DocumentationFiles.Add(newFile)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Devuelve el texto actual de la documentación del objeto
    ''' </summary>
    ''' <param name="cat"></param>
    ''' <param name="doc"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()> _
    Public Function ReadDocumentationOf(ByVal cat As ICommonCatalog, ByVal doc As IDocumentableTreeItem) As String
        Dim file = cat.DocumentationFileOf(doc)

        If file IsNot Nothing Then
            Return file.TryReadAllText
        Else
            Return Nothing
        End If
    End Function

    <Runtime.CompilerServices.Extension()> _
    Private Sub DeleteDocumentationFile(ByVal cat As ICommonCatalog, ByVal file As IFileLocation)
        ' The file is removed from the cache whether or not TryDelete succeeded.
        file.TryDelete()
        If cat.DocumentationFiles.Contains(file) Then
            cat.DocumentationFiles.Remove(file)
        End If
    End Sub

    <Runtime.CompilerServices.Extension()> _
    Private Sub DeleteParentDocumentationIfNeeded(ByVal cat As ICommonCatalog, ByVal doc As IDocumentableTreeItem)
        ' Deletes the item's files, then recurses into its parent; recursion stops at the
        ' first item without a parent or with documentation text, whose files are kept.
        ' Example: for C under undocumented B under root A, the files of C and B are deleted
        ' and A's are kept.
        Dim parent = doc?.DocumentationParent
        If parent IsNot Nothing AndAlso cat.ReadDocumentationOf(doc).EmptyIfNull.TrimAllWhitespace.IsNullOrEmpty Then
            Dim loadedFile = cat.LoadedDocumentationFileOf(doc)
            Dim actualFile = cat.ActualDocumentationFileOf(doc)

            If loadedFile IsNot Nothing Then
                cat.DeleteDocumentationFile(loadedFile)
            End If

            If actualFile IsNot Nothing Then
                cat.DeleteDocumentationFile(actualFile)
            End If

            cat.DeleteParentDocumentationIfNeeded(parent)
        End If
    End Sub
    ''' <summary>
    ''' Devuelve true si el catálogo actual tiene documentación
    ''' </summary>
    ''' <param name="cat"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()> _
    Public Function HasDocumentationFile(ByVal cat As ICommonCatalog) As Boolean
        ' The catalog is passed as its own documentable item, and only the cached list is
        ' consulted, not the disk.
        Return cat.HasDocumentationFile(cat)
    End Function
    ''' <summary>
    ''' Devuelve true si existe documentación traducida
    ''' </summary>
    ''' <param name="cat"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()> _
    Public Function ExistsDocumentation(ByVal cat As ICommonCatalog) As Boolean
        Return cat.DocumentationUrl IsNot Nothing OrElse cat.HasDocumentationFile
    End Function
    ''' <summary>
    ''' Elimina la información caché de los archivos de documentación
    ''' </summary>
    ''' <param name="cat"></param>
    <Runtime.CompilerServices.Extension()> _
    Public Sub ClearDocumentationFiles(ByVal cat As ICommonCatalog)
        ' After this, the next documentation lookup rescans the documentation folder.
        If CatalogDocumentationFiles.ContainsKey(cat) Then
            CatalogDocumentationFiles.Remove(cat)
        End If
    End Sub

    <System.Runtime.CompilerServices.Extension()> _
    Public Function FindTable(ByVal cat As ICommonCatalog, ByVal tableName As String, ByVal tableAlias As String) As ITable
        ' Both name and alias must match; FindAllTablesByName ignores the alias.
        Return cat.Tables.FirstOrDefault(Function(table) table.TableName.EsEquivalente(tableName) AndAlso table.TableAlias.EsEquivalente(tableAlias))
    End Function

    ''' <summary>
    ''' Devuelve la lista de todas las tablas que tienen en el catálogo el nombre dado, independientemente de su alias
    ''' </summary>
    ''' <param name="cat"></param>
    ''' <param name="tableName"></param>
    ''' <returns></returns>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function FindAllTablesByName(ByVal cat As ICommonCatalog, ByVal tableName As String) As IEnumerable(Of ITable)
        Return cat.Tables.Where(Function(table) table.TableName.EsEquivalente(tableName))
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function FindTableByAlias(ByVal cat As ICatalog, ByVal aliasName As String) As ITable
        Return cat?.Tables.EmptyIfNull.Where(Function(t) t.TableAlias.EsEquivalente(aliasName)).FirstOrDefault()
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function FindRoutine(ByVal cat As ICommonCatalog, ByVal name As String) As Routine
        Return cat.Routines.EmptyIfNull.FirstOrDefault(Function(r) r.Name = name)
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function IsRoutineImported(ByVal cat As ICommonCatalog, ByVal name As String) As Boolean
        Return cat.FindRoutine(name) IsNot Nothing
    End Function

    ''' <summary>
    ''' Devuelve todas las expresiones de filtrado que permiten seleccionar el objeto dado
    ''' </summary>
    ''' <param name="cat"></param>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function GetFilteringExpressions(ByVal cat As ICommonCatalog, ByVal obj As Object) As IEnumerable(Of IExpression)
        ' Reads every public property of obj's runtime type; properties that yield no
        ' expression are skipped.
        Return obj.GetType.GetProperties.Select(Function(prop) prop.GetFilteringExpression(obj, cat)).SkipNulls
    End Function
    <Runtime.CompilerServices.Extension()> _
    Public Function JoinsTo(ByVal cat As ICatalog, ByVal t As ITable) As IEnumerable(Of IJoin)
        ' Only joins whose second table is this same instance are returned, not joins starting
        ' from it.
        Return cat.Joins.EmptyIfNull.Where(Function(j) j.Table2 Is t)
    End Function

    <Runtime.CompilerServices.Extension()> _
    Public Function Transpile(ByVal cat As ICommonCatalog, ByVal sydadexSql As String) As IEnumerable(Of String)
        Return sydadexSql.Transpile(cat.EngineContext)
    End Function
    <Runtime.CompilerServices.Extension()> _
    Public Function TranspileSingle(ByVal cat As ICommonCatalog, ByVal sydadexSql As String) As String
        Return cat.Transpile(sydadexSql).Single
    End Function

    ''' <summary>
    ''' Elimina los objetos a los que el usuario principal del catálogo no tiene acceso
    ''' </summary>
    ''' <param name="cat"></param>
    <Runtime.CompilerServices.Extension()> _
    Public Sub RemoveUnauthorizedBusinessItems(ByVal cat As ICommonCatalog)
        ' With authentication off nothing is filtered. Otherwise every item's children are
        ' filtered first, then the top-level items, all for the catalog's own user.
        If cat.LocalAuthenticationMode <> SydadexAuthenticationMode.None Then
            Dim user = cat.User
            For Each item In cat.AllItems
                item.Items = item.Items.AuthorizedBusinessItems(user)
            Next
            cat.Items = cat.Items.AuthorizedBusinessItems(user)
        End If
    End Sub
End Module
