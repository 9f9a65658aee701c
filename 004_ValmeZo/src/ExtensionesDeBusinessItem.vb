' Extension methods that give business items their derived behaviour: localized names, data types,
' formats, lists of values, map coordinates, documentation, authorization and tree navigation.
' Several results are cached in module-level dictionaries keyed by the SQL text that QueryLov or
' QueryForCoordinates builds, so items whose queries come out identical share one cached entry.
' GetLovDataTable, Hierarchy and GetDataType all depend on QueryLov, and ForgetListOfValues or
' ForgetAllListOfValues must be called for a list of values to be run again. Coordinates are
' cached separately and are refreshed only when ListadoDeCoordenadas is called with sobrescribir
' set to True.
Imports System.Collections.Concurrent
Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Public Module ExtensionesDeBusinessItem

    Private ReadOnly AllLanguages As IEnumerable(Of Languages) = [Enum].GetValues(GetType(Languages)).ToList(Of Languages)
    ''' <summary>
    ''' Maps a list-of-values query to the type of its description column, so the schema is looked
    ''' up once per distinct query text.
    ''' </summary>
    Friend DiccionarioDeTipos As New ConcurrentDictionary(Of String, Type)
    ''' <summary>
    ''' List-of-values tables and hierarchies are cached by query text and are cleared together by
    ''' ForgetListOfValues and ForgetAllListOfValues; neither method touches the type or coordinate
    ''' caches.
    ''' </summary>
    Private DicLovDatatables As New ConcurrentDictionary(Of String, DataTable)
    Private DicHierarchies As New ConcurrentDictionary(Of String, Hierarchy)
    ''' <summary>
    ''' A plain Dictionary, unlike the concurrent caches above, filled and overwritten only by
    ''' ListadoDeCoordenadas.
    ''' </summary>
    Friend ReadOnly DiccionarioDeCoordenadas As New Dictionary(Of String, IEnumerable(Of Coordinate))

    <Extension>
    Public Function DefaultLanguage(Objeto As ICommonBusinessItem) As Languages
        ' When the catalog is Nothing the null-conditional yields Nothing, and If falls back to
        ' Languages.SystemLanguage.
        Return If(CType(Objeto.Catalog, ICommonCatalog)?.DefaultLanguage, Languages.SystemLanguage)
    End Function

    <Extension>
    Public Function CurrentLocalizedName(Objeto As ICommonBusinessItem) As String
        Dim catalog As ICommonCatalog = CType(Objeto?.Catalog, ICommonCatalog)
        ' Without a catalog there is no selected language, so the untranslated Name is returned.
        If catalog Is Nothing Then Return Objeto.Name
        Return Objeto.NameLocalized(catalog.GetSelectedLanguage)
    End Function

    <Extension>
    Public Function NameLocalized(Objeto As ICommonBusinessItem, lang As Languages) As String
        Dim NombreLocalizado As String = Objeto.Translations?.GetTranslationIn(lang)?.Translate
        ' A missing or empty translation falls back to Name, so a caller always gets some text;
        ' for example, with no translation in the requested language, "Ciudad" comes back
        ' unchanged.
        Return If(NombreLocalizado.IsNullOrEmpty, Objeto.Name, NombreLocalizado)
    End Function

    <Extension>
    Public Function LocalizedLanguages(Objeto As ICommonBusinessItem) As IEnumerable(Of Languages)
        ' Translations may be Nothing, in which case the list of languages is empty rather than
        ' Nothing.
        Return Objeto.Translations.EmptyIfNull.Select(Function(t) t.Language).ToList
    End Function

    <Extension>
    Public Function Translation(item As ICommonBusinessItem, lang As Languages) As ITranslation
        Return item.Translations?.GetTranslationIn(lang)
    End Function

    <Extension>
    Public Function ExistLocalizedNameIn(Objeto As ICommonBusinessItem, lang As Languages) As Boolean
        Return Objeto.LocalizedLanguages.Contains(lang)
    End Function


    ''' <summary>
    ''' An explicit DataType wins; otherwise the type is read from the schema of the list-of-values
    ''' query.
    ''' </summary>
    <Extension>
    Public Function GetDataType(objeto As ICommonBusinessItem) As Type
        If objeto.DataType IsNot Nothing Then
            Return objeto.DataType
        Else
            Try
                Dim sqlQuery As String = objeto.QueryLov
                If DiccionarioDeTipos.ContainsKey(sqlQuery) Then
                    Return DiccionarioDeTipos(sqlQuery)
                Else
                    ' QueryLov always puts the description column first, so column 0 and the
                    ' column named by DescriptionAttribute are the same one.
                    Dim sch As DataTable = objeto.Catalog.Cast(Of ICommonCatalog).GetSchema(sqlQuery)
                    DiccionarioDeTipos.TryAdd(sqlQuery, sch.Columns(SpecialColumnNames.Item.DescriptionAttribute).DataType)
                    Return sch.Columns(0).DataType
                End If
            Catch ex As System.Exception
                ' Any failure while building or running the schema query yields Object, so callers
                ' never receive Nothing from this branch.
                Return GetType(Object)
            End Try
        End If
    End Function
    <Extension>
    Public Function IsDataTypeMissing(bi As ICommonBusinessItem) As Boolean
        ' Folders and filters never report a missing data type, whatever their DataType holds.
        Return bi.EsCarpeta = False AndAlso bi.EsFiltro = False AndAlso bi.DataType Is Nothing
    End Function
    <Extension>
    Public Function HasListOfValues(bi As ICommonBusinessItem) As Boolean
        If bi.EsDimension Then
            ' Only dimensions can have a list of values, and an unset LovEnabled counts as
            ' enabled.
            Return If(bi.LovEnabled, True)
        Else
            Return False
        End If
    End Function
    <Extension>
    Public Function OrderByListaValores(objeto As ICommonBusinessItem) As IExpression
        Return objeto.LovOrderBy
    End Function
    <Extension>
    Public Function TryListOfValues(objeto As ICommonBusinessItem) As List(Of Object)
        ' A null item and any exception while running the list of values both give an empty list,
        ' so callers can enumerate the result without checks.
        If objeto Is Nothing Then Return New List(Of Object)
        Try
            Return objeto.ListOfValues
        Catch ex As Exception
            Return New List(Of Object)
        End Try
    End Function
    <Extension>
    Public Function IsHierarchicalDimension(obj As ICommonBusinessItem) As Boolean
        ' A dimension is hierarchical only when both the id column and the parent id column are
        ' set.
        Return obj.EsDimension AndAlso obj.IdColumn IsNot Nothing AndAlso obj.IdParentColumn IsNot Nothing
    End Function
    <Extension>
    Public Function IdColumnAlias(obj As ICommonBusinessItem) As String
        ' Builds, for an item named Ciudad, an alias of the form "id Ciudad " followed by its
        ' Guid; the Guid keeps aliases distinct between items with the same name.
        Return $"id {obj.Name} {obj.Guid}"
    End Function
    <Extension>
    Public Function GetLovDataTable(obj As ICommonBusinessItem) As DataTable
        Dim sqlQuery As String = obj.QueryLov
        ' GetOrAdd runs the query only on a cache miss; under concurrent calls
        ' ConcurrentDictionary may run the factory more than once, but one table is kept. The
        ' request name shows the item's name in the literal's format.
        Return DicLovDatatables.GetOrAdd(sqlQuery, Function() CType(obj.Catalog, ICommonCatalog).ExecuteQuery(New SydadexSqlExecutionRequest(sqlQuery, CType(obj.Catalog, ICommonCatalog).EngineContext) With {.Name = String.Format(Language.Literals.ListOfValuesParameterBetweenParentheses, obj.Name)}))
    End Function
    <Extension>
    Public Function Hierarchy(obj As ICommonBusinessItem) As Hierarchy
        ' Non-hierarchical items get Nothing and never create a cache entry.
        If obj.IsHierarchicalDimension = False Then Return Nothing
        Dim sqlQuery As String = obj.QueryLov
        Return DicHierarchies.GetOrAdd(sqlQuery, Function() New Hierarchy(obj))
    End Function
    Public Sub ForgetAllListOfValues()
        DicLovDatatables.Clear()
        DicHierarchies.Clear()
    End Sub
    <Extension>
    Public Sub ForgetListOfValues(obj As ICommonBusinessItem)
        Dim sqlQuery As String = obj.QueryLov
        ' Both caches are keyed by the same query text, so this also drops entries shared with any
        ' other item whose QueryLov is identical.
        DicLovDatatables.RemoveIfExists(sqlQuery)
        DicHierarchies.RemoveIfExists(sqlQuery)
    End Sub

    <Extension>
    Public Function ListOfValues(objeto As ICommonBusinessItem) As List(Of Object)
        ' Runs through the cached table, so repeated calls do not query again until the cache is
        ' forgotten.
        Return objeto.GetLovDataTable.DistinctValues(SpecialColumnNames.Item.DescriptionAttribute)
    End Function

    <Extension>
    Public Function HasListOfValue(objeto As ICommonBusinessItem) As Boolean
        If objeto.EsCarpeta Or objeto.EsFiltro Then Return False
        ' Unlike HasListOfValues, this does not require a dimension; it excludes only folders and
        ' filters, and an unset LovEnabled still counts as enabled.
        Return objeto.LovEnabled.IsNull OrElse objeto.LovEnabled.Value = True
    End Function


    <Extension>
    Public Function QueryLov(objeto As ICommonBusinessItem) As String
        Dim sSQL As New Text.StringBuilder
        ' Orders by the first select column unless an ordering expression exists, in which case
        ' the min() column at position 2 is used.
        Dim order_by As String = "1"
        sSQL.AppendLine("SELECT")
        Dim select_clause As New List(Of String)
        ' Columns are added in a fixed order (description, order, id, parent id), and that order
        ' is what the positional ORDER BY and GetDataType's column 0 rely on.
        select_clause.Add($"{objeto.Definition.SydadexSql} AS [{SpecialColumnNames.Item.DescriptionAttribute}]")
        If objeto.OrderByListaValores IsNot Nothing Then
            order_by = "2"
            select_clause.Add($"min({objeto.OrderByListaValores.SydadexSql}) AS [{SpecialColumnNames.Order.DescriptionAttribute}]")
        End If
        If objeto.IdColumn IsNot Nothing Then select_clause.Add($"{objeto.IdColumn.SydadexSql} AS [{SpecialColumnNames.Id.DescriptionAttribute}]")
        If objeto.IdParentColumn IsNot Nothing Then select_clause.Add($"{objeto.IdParentColumn.SydadexSql} AS [{SpecialColumnNames.IdParent.DescriptionAttribute}]")
        sSQL.AppendLine(select_clause.JoinCommaLines.Tabulado)
        sSQL.AppendLine($"FROM DATABASE {objeto.Catalog.Name.EncorchetaSiToca} {LovPredicateSydadexSql(objeto)} ")
        ' Trim removes the trailing space when the order mode renders as an empty string; for
        ' example, with an ordering expression and ascending mode the line reads "ORDER BY 2"
        ' followed by that mode's SQL.
        sSQL.AppendLine($"ORDER BY {order_by} {objeto.LovOrderMode.SydadexSql}".Trim)
        Return sSQL.ToString
    End Function
    Private Function LovPredicateSydadexSql(bi As ICommonBusinessItem) As String
        ' Yields the whole WHERE clause or nothing, so the FROM line needs no condition of its
        ' own.
        If bi.LovPredicate Is Nothing Then Return String.Empty Else Return "WHERE " & bi.LovPredicate.SydadexSql
    End Function
    <Extension>
    Public Function ListadoDeCoordenadas(objeto As ICommonBusinessItem) As IEnumerable(Of Coordinate)
        ' Uses the cached coordinates when present and never forces a refresh.
        Return objeto.ListadoDeCoordenadas(False)
    End Function
    ''' <summary>
    ''' Obtiene un enumerable de las coordenadas del atributo ''objeto'' en el caso de que no se hubiesen obtenido previamente, en caso contrario las obtiene del diccionario
    ''' </summary>
    ''' <param name="objeto">Es el atributo al que se hará referncia</param>
    ''' <returns>Devuelve un enumerable de las coordenadas del atributo</returns>
    <Extension>
    Public Function ListadoDeCoordenadas(objeto As ICommonBusinessItem,
                                         sobrescribir As Boolean) As IEnumerable(Of Coordinate)
        ' Items without a usable bubble or shape map configuration get Nothing, not an empty list.
        If Not objeto.AreGeographyFieldsConfigured Then Return Nothing
        Dim sqlQuery As String = objeto.QueryForCoordinates
        ' The query runs when a refresh is asked for or when this query text has no cached result
        ' yet.
        If sobrescribir Or DiccionarioDeCoordenadas.ContainsKey(sqlQuery) = False Then
            Dim filas = CType(objeto.Catalog, ICommonCatalog).ExecuteQuery(sqlQuery).Rows.Cast(Of Object).Select(Function(r) CType(r, DataRow))
            ' Rows without a name are always dropped. With a bubble map configured, rows also need
            ' both latitude and longitude; with a shape map configured, they also need a map id,
            ' so a row may be dropped by either or both rules.
            Dim retorno = filas.Where(Function(r) r(NameOf(Coordinate.Name)) IsNot DBNull.Value AndAlso
                                                  (Not objeto.IsBubleMapConfigured OrElse
                                                   (r(NameOf(Coordinate.Latitude)) IsNot DBNull.Value AndAlso r(NameOf(Coordinate.Longitude)) IsNot DBNull.Value)) AndAlso
                                                  (Not objeto.IsShapeMapConfigured OrElse Not r(NameOf(Coordinate.MapId)) Is DBNull.Value)).
                                Select(Function(r) New Coordinate(r)).ToList
            ' The cached list replaces any earlier result for the same query, which is how
            ' sobrescribir refreshes it.
            DiccionarioDeCoordenadas(sqlQuery) = CType(retorno, IEnumerable(Of Coordinate))
            Return retorno
        Else
            Return DiccionarioDeCoordenadas(sqlQuery)
        End If
    End Function

    <Extension>
    Public Function QueryForCoordinates(bi As ICommonBusinessItem) As String
        Dim sSQL As New Text.StringBuilder
        ' Geography fields that are not set render as the literal NULL, so the four result columns
        ' are always present for the Coordinate constructor.
        Dim expr As Func(Of IExpression, String) = Function(exp) If(exp Is Nothing, "NULL", exp.SydadexSql)
        sSQL.AppendLine($"Select {bi.Definition.SydadexSql} As {NameOf(Coordinate.Name)},")
        sSQL.AppendLine($"{expr(bi.GeographyIdFieldLinkToMapAttribute)} As {NameOf(Coordinate.MapId)},")
        sSQL.AppendLine($"{expr(bi.GeographyLatitudeField)} As {NameOf(Coordinate.Latitude)},")
        sSQL.AppendLine($"{expr(bi.GeographyLongitudeField)} As {NameOf(Coordinate.Longitude)}")
        sSQL.AppendLine($"FROM DATABASE {bi.Catalog.Name.EncorchetaSiToca}")
        Return sSQL.ToString
    End Function
    <Extension>
    Public Function AreGeographyFieldsConfigured(bi As ICommonBusinessItem) As Boolean
        ' A bubble map needs the item to be a geography dimension as well as latitude and
        ' longitude fields, while a shape map needs only its map attribute and link field.
        Return (bi.IsGeographyDimension AndAlso bi.IsBubleMapConfigured) OrElse bi.IsShapeMapConfigured
    End Function
    <Extension>
    Public Function IsBubleMapConfigured(bi As ICommonBusinessItem) As Boolean
        Return bi.GeographyLatitudeField IsNot Nothing AndAlso bi.GeographyLongitudeField IsNot Nothing
    End Function
    <Extension>
    Public Function IsShapeMapConfigured(bi As ICommonBusinessItem) As Boolean
        Return bi.MapAttribute.NotIsNullOrEmpty AndAlso bi.GeographyIdFieldLinkToMapAttribute IsNot Nothing
    End Function
    <Extension>
    Public Function DisplayFormat(obj As ICommonBusinessItem, engine As EngineContext) As String
        Dim format As IFormat = obj.GetCurrentFormat(engine)
        ' A null item or an item with no resolvable format gives Nothing rather than an empty
        ' string.
        Return If(format Is Nothing, Nothing, format.DisplayFormat)
    End Function

    <Extension>
    Public Function GetCurrentFormat(obj As ICommonBusinessItem,
                                     engine As EngineContext) As IFormat
        ' Precedence is an explicit format, then a "€" in the name (currency, 2 decimals),
        ' then a "%" in the name (percent, 1 decimal), then the data type, then a variable's
        ' format, then whole numbers for indicators, and last the definition's default (the
        ' item's own data type when the definition names the item itself, as c.ciudad names Ciudad).
        Return If(obj Is Nothing, Nothing,
           If(Not obj.Format.IsNullOrEmpty, obj.Format,
           If(obj.Name.Contains("€"), New CurrencyFormat(2),
           If(obj.Name.Contains("%"), New PercentageFormat(1),
           If(obj.DataType IsNot Nothing, obj.DataType.DefaultStringFormat.ToFormat,
           If(obj.Definition.IsVariableName(engine),
              obj.Definition.VariableExpression(engine).DefaultStringFormat(engine).ToFormat,
           If(obj.EsIndicador,
              New NumberFormat(0),
              If(obj.Definition.BusinessItem Is obj, obj.GetDataType.DefaultStringFormat, obj.Definition.DefaultStringFormat(engine)).ToFormat
             )))))))
    End Function
    <Extension>
    Public Function FindItemByIdentifier(objs As IEnumerable(Of IBusinessItem), identificador As String) As ICommonBusinessItem
        ' Returns the first item whose Guid equals the identifier or whose name matches it through
        ' EsIgualA, and Nothing when none does.
        Return CType(objs.FirstOrDefault(Function(o) o.Guid = identificador OrElse o.Name.EsIgualA(identificador)), ICommonBusinessItem)
    End Function
    <Extension>
    Public Function ToolTipAdvanced(bi As ICommonBusinessItem) As String
        ' The description and the SQL definition are separated by a blank line, and a result that
        ' is empty after trimming is returned as Nothing.
        Dim longDescription As String = String.Join(vbCrLf & vbCrLf, {bi.Description, bi.Definition?.SydadexSql}).TrimAllWhitespace
        If longDescription.Length > 0 Then Return longDescription Else Return Nothing
    End Function
    <Extension>
    Public Function GetToolTip(bi As ICommonBusinessItem) As String
        ' Holding the Control key switches the tooltip to the longer text with the definition's
        ' SQL.
        If Device.IsControlKeyDown Then
            Return bi.ToolTipAdvanced
        Else
            Return bi.Description
        End If
    End Function
    <Extension>
    Public Function FormatValue(obj As ICommonBusinessItem, value As Object) As String
        ' Database nulls and the select-all marker are handled before any format is applied.
        If value Is DBNull.Value Then Return "NULL"
        If value Is SelectAll.Value Then Return Language.Literals.All
        If obj IsNot Nothing Then
            ' No engine context is passed, so a format that can only come from a variable's
            ' expression is resolved without one.
            Dim format As String = DisplayFormat(obj, Nothing)
            ' The display format goes into a composite format string; a format of N2, for
            ' instance, builds "{0:N2}".
            Return String.Format($"{{0:{format}}}", value)
        Else
            Return value?.ToString
        End If
    End Function

    <Extension>
    Public Function SQLConGuids(obj As ICommonBusinessItem) As String
        Return obj.Definition.SydadexSqlWithGuids
    End Function
    <Extension>
    Public Function IncluyeAlgunObjetoDe(obj As ICommonBusinessItem, buscados As IEnumerable(Of ICommonBusinessItem)) As Object
        ' Searches the children depth first before the item itself and returns a boxed Boolean,
        ' True on the first match.
        For Each child As ICommonBusinessItem In obj.Items.EmptyIfNull
            If child.IncluyeAlgunObjetoDe(buscados) Then Return True
        Next
        Return buscados.Contains(obj)
    End Function

    <Extension>
    Public Function IsType(Of T)(obj As Object) As Boolean
        If obj Is Nothing Then Return False
        Return ExtensionesDeType.IsType(Of T)(obj.GetType)
    End Function

    <Extension>
    Public Function HasValidUrlDocumentation(item As ICommonBusinessItem) As Boolean
        Return item.UrlDocumentation.IsValidAbsoluteUri
    End Function

    ''' <summary>
    '''   Abre un fichero web con la definición de la métrica en PDMS.
    '''   Si no hay una URL asociada, puedo abrir un fichero temporal local.
    ''' </summary>
    <Extension>
    Public Sub OpenItemDocumentation(item As ICommonBusinessItem)
        ' A valid URL is opened directly; a non-empty but invalid one is reported instead of
        ' falling back to a generated file.
        If HasValidUrlDocumentation(item) Then
            item.UrlDocumentation.ProcessStart()
        ElseIf item.UrlDocumentation.IsNotNullOrEmpty() Then
            UserInteraction.Box(String.Format(Language.Literals.UrlIncorrectFormatParameterBetweenQuotes, item.UrlDocumentation))
        Else
            Dim file As IO.FileInfo = item.GenerateBusinessItemDocumentationFile()
            If file IsNot Nothing Then
                file.Start()
            Else
                UserInteraction.Box(String.Format(Language.Literals.TheBusinessItemParameterBetweenQuotesIsNotDocumented, item.Name))
            End If
        End If
    End Sub

    ''' <summary>
    '''   Si no hay una URL asociada, puedo abrir un fichero temporal local.
    ''' </summary>
    ''' <param name="item">Objeto al que buscarle la documentación</param>
    ''' <returns>FileInfo con la documentación generada en el directorio temporal.</returns>
    <Extension>
    Public Function GenerateBusinessItemDocumentationFile(item As ICommonBusinessItem) As IO.FileInfo
        Dim html As String = Nothing
        ' A documentation file that exists now takes precedence over documentation read through
        ' IDocumentable.
        If item.HasDocumentationFileNow Then
            html = item.DocumentationLocation.ReadAllText
        ElseIf CType(item, IDocumentable).IsDocumented() Then
            html = item.ReadDocumentationOrDefault
        End If
        If html.IsNotNullOrEmpty Then
            Dim file As IO.FileInfo = item.DocumentationFile
            ' All documentation files are generated before the extended HTML is built from the
            ' text read above.
            item.GenerateAllDocumentationFiles()
            Dim doc As XDocument = CType(item, IDocumentableTreeItem).GenerateExtendedDocumentationHtml(html)
            file.WriteText(doc.ToString)
            Return file
        Else
            ' Nothing signals that no documentation exists, which OpenItemDocumentation reports to
            ' the user.
            Return Nothing
        End If
    End Function

    <Extension>
    Public Sub OpenCatalogDocumentation(item As ICommonBusinessItem)
        item.CommonCatalog.OpenCatalogDocumentation
    End Sub

    <Extension>
    Public Function CommonCatalog(item As ICommonBusinessItem) As ICommonCatalog
        Return CType(item.Catalog, ICommonCatalog)
    End Function

    ''' <summary>
    ''' Devuelve el hash del nombre de la métrica para poder sustituir los textos.
    ''' </summary>
    <Extension>
    Public Function TranslationHash(bi As ICommonBusinessItem) As String
        Return bi.Name.TranslationHash
    End Function

    <Extension>
    Public Function IsHyperlink(bi As ICommonBusinessItem) As Boolean
        Return bi.Format.IsHyperlink
    End Function
    <Extension>
    Public Function IsImage(bi As ICommonBusinessItem) As Boolean
        Return bi.Format.IsImage
    End Function

    <Extension>
    Public Function IsNumeric(bi As ICommonBusinessItem) As Boolean
        Return bi.GetDataType.IsNumericType
    End Function

    <Extension>
    Public Function ActualAggregationFunction(bi As ICommonBusinessItem) As AggregationTypes
        If bi Is Nothing Then Return AggregationTypes.None
        ' An explicitly set aggregation wins; otherwise numeric indicators default to Sum and
        ' everything else to None.
        If bi.AggregationFunction <> AggregationTypes.None Then Return bi.AggregationFunction
        If bi.EsIndicador AndAlso bi.IsNumeric Then Return AggregationTypes.Sum Else Return AggregationTypes.None
    End Function

    <Extension>
    Public Function DocumentationLocation(bi As ICommonBusinessItem) As IFileLocation
        Return bi.CommonCatalog.DocumentationFileOf(bi)
    End Function

    <Extension>
    Public Function HasDocumentationFileNow(bi As ICommonBusinessItem) As Boolean
        Return bi.CommonCatalog.HasDocumentationFileNow(bi)
    End Function

    <Extension>
    Public Function HasDocumentationFile(bi As ICommonBusinessItem) As Boolean
        Return bi.CommonCatalog.HasDocumentationFile(bi)
    End Function

    <Extension>
    Public Function ExistsDocumentation(bi As ICommonBusinessItem) As Boolean
        Return HasValidUrlDocumentation(bi) OrElse bi.HasDocumentationFile
    End Function

    <Extension>
    Public Function IsColumnName(bi As IBusinessItem) As Boolean
        Return (bi?.Definition?.IsColumnName).ByDefaultFalse
    End Function

    <Extension>
    Public Function IsColumnFrom(bi As IBusinessItem, table As ITable) As Boolean
        Return bi.IsColumnName AndAlso
               bi.TablesUsed.EmptyIfNull.Count = 1 AndAlso bi.TablesUsed.[Single].EsTablaEquivalenteConMismoAlias(table)
    End Function

    <Extension>
    Public Function UsableName(bi As ICommonBusinessItem) As String
        ' Duplicate names are made unique with the Guid; otherwise the name is bracketed through
        ' EncorchetaSiToca.
        Return If(bi.IsDuplicate, bi.NameWithGuid(), bi.Name.EncorchetaSiToca)
    End Function

    <Extension>
    Public Function IsAuthorized(bi As ICommonBusinessItem, user As AuthenticatedUser) As Boolean
        Return user.AnonymousIfNull.IsAuthorized(bi)
    End Function

    ''' <summary>
    ''' Returns sorted listo of passed items authorized to be seen by the user.
    ''' </summary>
    <Extension>
    Public Function AuthorizedBusinessItems(items As IEnumerable(Of IBusinessItem), user As AuthenticatedUser) As List(Of ICommonBusinessItem)
        ' Items without authorizations are always kept, and the input order is preserved; a null
        ' sequence returns Nothing.
        Return items?.Select(Function(item) CType(item, ICommonBusinessItem)).
                      Where(Function(item) item.Authorizations Is Nothing OrElse item.IsAuthorized(user)).ToList
    End Function

    <Extension>
    Public Iterator Function AllBusinessItems(businessItem As IBusinessItem) As IEnumerable(Of ICommonBusinessItem)
        ' Pre-order and lazy: the item itself comes first, then each child's subtree in turn.
        Yield CType(businessItem, ICommonBusinessItem)
        If businessItem.Items IsNot Nothing Then
            For Each subItem In businessItem.Items
                For Each item In subItem.AllBusinessItems
                    Yield item
                Next
            Next
        End If
    End Function

    <Extension>
    Public Iterator Function AllParents(bi As ICommonBusinessItem) As IEnumerable(Of ICommonBusinessItem)
        ' Parents are found by scanning every catalog item for one whose Items contains the
        ' current item, so each step up is a linear search.
        Dim allItems As IEnumerable(Of IBusinessItem) = bi.Catalog.AllItems
        Dim actual As ICommonBusinessItem = bi
        While (actual IsNot Nothing)
            Dim padre As ICommonBusinessItem =
                CType(allItems.FirstOrDefault(Function(item) item.Items.EmptyIfNull.Contains(actual)), ICommonBusinessItem)
            ' Yields the nearest parent first and stops at the root; the starting item itself is
            ' never yielded.
            If padre IsNot Nothing Then Yield padre
            actual = padre
        End While
    End Function
End Module
