Imports System.IO
Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Public Module ExtensionesDeFileSystemInfo
    Private Const CatalogName As String = "Catalog"
    Friend Const RootReplacementName As String = "root"
    Private MemCmlComponents As New Sydadex.Sql.FileContentDictionary(Of CmlComponentGroup)

    <Extension>
    Public Function TryAuthorizations(fi As FileSystemInfo) As IEnumerable(Of IAuthorization)
        ' The second argument is the fallback, a list holding only AuthenticatedUser.DefaultDeny,
        ' so an unreadable header yields a deny rule rather than an empty list.
        Return [Try](Of List(Of IAuthorization))(
            Function() As List(Of IAuthorization)
                Return Authorizations(fi).ToList
            End Function,
            New List(Of IAuthorization)({AuthenticatedUser.DefaultDeny}))
    End Function

    <Extension>
    Public Function AutorizacionesPropias(fs As FileSystemInfo) As IEnumerable(Of IAuthorization)
        ' Metadata files keep their rules in the catalog they deserialize to, and other files keep
        ' them in the Auth header. Either branch can return Nothing.
        If TypeOf fs Is FileInfo AndAlso DirectCast(fs, FileInfo).FileExtension = FileExtensions.metadata Then
            Return TrySydadexDeserializeFast(Of ICommonCatalog)(DirectCast(fs, FileInfo))?.Authorizations
        Else
            Return fs.TryReadHeaderProperty(Of IEnumerable(Of IAuthorization))("Auth")
        End If
    End Function

    ''' <summary>
    ''' Busca en todas las cabeceras de todos lor archivos de header que
    ''' le correspondan a <paramref name="fi"/>, buscando la primera ocurrencia
    ''' del string <paramref name="propertyName"/> en ellos. 
    ''' </summary>
    <Extension> Public Function FindPropertyInAllHeaderFiles(Of T)(fi As FileSystemInfo, propertyName As String) As T
        ' Headers come nearest first, so the closest definition wins. When no header has the
        ' property the result is the default of T.
        For Each dic As ExpressionDictionary In AllHeaders(fi)
            If dic.ContainsKey(propertyName) Then
                Return dic.GetItem(Of T)(propertyName)
            End If
        Next
        Return Nothing
    End Function

    <Extension> Public Function MarkdownEngineContext(cat As ICommonCatalog,
                                                      Optional rootDirectory As IO.DirectoryInfo = Nothing) As EngineContext
        Dim r As New EngineContext With {
            .MarkdownOptions = New MarkdownOptions, .Catalogs = {cat}.SkipNulls.ToList, .Connection = cat?.DataSource}
        Return r
    End Function

    <Extension> Public Function MarkdownEngineContext(file As FileInfo,
                                                      Optional rootDirectory As IO.DirectoryInfo = Nothing) As EngineContext
        Return file.DefaultCatalog(rootDirectory).MarkdownEngineContext
    End Function

    ''' <summary>
    ''' El catalogo que se debe asumir respecto de un archivo dado
    ''' Se ubica buscando en las cabeceras de los archivos el metadato
    ''' 'Catalog:'.xml
    ''' </summary>
    <Extension> Public Function DefaultCatalog(file As FileInfo,
                                               Optional rootDirectory As IO.DirectoryInfo = Nothing) As ICommonCatalog
        Dim dic As StringDictionary(Of String)
        ' Without a root directory only the file's own header is read, not those of its parent
        ' folders.
        If rootDirectory Is Nothing Then
            dic = file.YamlDictionary
        Else
            dic = AllHeaderFiles(file, rootDirectory).YamlDictionary
        End If
        ' A missing Catalog key gives Nothing, but a key naming a file that cannot be found
        ' throws.
        If Not dic.ContainsKey(CatalogName) Then Return Nothing
        Dim catPath = dic.GetIfExists(CatalogName)
        Dim catFile = Files.FindMetadata(dic.Item(CatalogName))
        If catFile Is Nothing Then Throw New CatalogNotFoundException(catPath)
        Return catFile.SydadexDeserialize(Of ICommonCatalog)
    End Function

    Private Function IsWebRoot(fi As FileSystemInfo) As Boolean
        Return TypeOf fi Is DirectoryInfo AndAlso fi.IsWebDirectory()
    End Function

    ''' <summary>
    ''' Devuelve las variables que indica el campo @Variables del archivo dado.
    ''' </summary>
    <Extension> Private Function Variables(file As FileSystemInfo) As ExpressionDictionary
        Return file.TryReadHeaderProperty(Of ExpressionDictionary)(NameOf(Variables))
    End Function

    <Extension> Friend Function DataContextVariables(file As FileSystemInfo) As IEnumerable(Of ISydadexConsulta)
        Return file.TryReadHeaderProperty(Of IEnumerable(Of ISydadexConsulta))(NameOf(DataContextVariables))
    End Function

    <Extension> Private Function OptionalVariables(file As FileSystemInfo) As ExpressionDictionary
        Return file.TryReadHeaderProperty(Of ExpressionDictionary)(NameOf(OptionalVariables))
    End Function

    <Extension> Public Function Route(file As FileSystemInfo) As PathString
        Return file.TryReadHeaderProperty(Of PathString)(NameOf(Route))
    End Function

    ''' <summary>
    ''' Un template tiene dos partes: el catalogo de componentes que
    ''' se puede cargar en CmlComponentGroup para mostrar y tambien
    ''' editar componentes. Y el template que es un archivo de texto
    ''' a quemar con datos que se obtengan del cml del archivo en
    ''' cuestion.
    ''' Un template se puede buscar en un archivo o directorio dados
    ''' desde la carpeta actual hacia arriba.
    ''' </summary>
    ''' <param name="fileOrDir">El archivo o directorio desde el que se inicia la busqueda</param>
    ''' <remarks>
    ''' Se busca el ComponentsLocation dado en el encabezado del archivo
    ''' fileOrDir, o en su directorio padre si no se encuentra allí, y
    ''' así sucesivamente hasta que termina el árbol de directorios o se
    ''' llega a la raíz web.
    ''' </remarks>
    <Extension> Public Function Template(fileOrDir As FileSystemInfo) As ComponentsLocation
        Dim f = fileOrDir.HeaderFile
        Dim r As ComponentsLocation
        Dim parent As IO.DirectoryInfo
        If f.Exists Then
            r = f.TryReadHeaderProperty(Of ComponentsLocation)(NameOf(Template))
            If r IsNot Nothing Then Return r
        End If
        parent = fileOrDir.ParentDirectory
        ' A web root's own header is still read above, but the search never goes past it.
        If parent IsNot Nothing AndAlso Not IsWebRoot(fileOrDir) Then
            Return parent.Template
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' El directorio o archivo indicado le pertenece a la sección de
    ''' recursos compartidos por la gente.
    ''' </summary>
    <Extension> Public Function IsResourcesDirectory(file As FileSystemInfo) As Boolean
        Return file.TryReadHeaderProperty(Of Boolean)(NameOf(IsResourcesDirectory))
    End Function

    <Extension> Friend Function CmlComponentGroup(file As IO.FileInfo) As CmlComponentGroup
        ' The XML is read only when the cache has no entry for this file.
        Return MemCmlComponents.GetOrAdd(file, Function() file.ReadSydadexXml(Of CmlComponentGroup))
    End Function

    <Extension> Public Function AllVariables(fileOrDir As FileSystemInfo) As IEnumerable(Of ExpressionDictionary)
        Return fileOrDir.ParentWebDirectories.Select(Function(f) f.Variables).SkipNulls
    End Function

    <Extension> Public Function AllOptionalVariables(fileOrDir As FileSystemInfo) As ExpressionDictionary
        ' Reverse puts the item's own header first and its ancestors after it before Combine. The
        ' result is Nothing, not an empty dictionary, when no level defines OptionalVariables.
        Dim l = fileOrDir.ParentWebDirectories.Select(Function(f) f.OptionalVariables).Reverse.SkipNulls.ToList
        If l.Count = 0 Then Return Nothing
        Return l.Combine
    End Function

    <Extension> Public Function AllDataContextVariables(fileOrDir As FileSystemInfo) As IEnumerable(Of ISydadexConsulta)
        ' Queries come outermost folder first.
        Return fileOrDir.ParentWebDirectories.SelectMany(Function(f) f.DataContextVariables.EmptyIfNull).SkipNulls
    End Function

    <Extension> Public Function CmlComponentsGroups(file As FileSystemInfo) As IEnumerable(Of CmlComponentGroup)
        Dim loc = file.Template
        If loc Is Nothing Then Return {}
        Return loc.AllGroups
    End Function

    <Extension> Public Function CmlComponentsDictionary(groups As IEnumerable(Of CmlComponentGroup)) As StringDictionary(Of CmlComponent)
        Dim allc = groups.EmptyIfNull.Select(Function(g) g.AllComponents).Union.ToList
        Dim r As New StringDictionary(Of CmlComponent)
        Dim item As CmlComponent
        ' The same component name in two groups throws instead of letting one group overwrite the
        ' other.
        For Each item In allc
            Dim k = item.Name
            If Not r.ContainsKey(k) Then
                r.Add(k, item)
            Else
                Throw New ArgumentException(String.Format(Language.Literals.AnItemWithSameKeyParameterBetweenQuotesWasAlreadyAdded, k))
            End If
        Next
        ' The default markdown template is added after the group components.
        Dim defaultTemplate = CommonResources.DefaultMarkdownTemplate
        item = New CmlComponent(defaultTemplate) With {.Name = "DefaultMarkdownTemplate"}
        r.Add(item.Name, item)
        Return r
    End Function

    ''' <summary>
    ''' Los diccionarios de componentes que afectan el archivo o directorio indicado.
    ''' Se obtienen de los grupos de componentes del Template que le corresponde
    ''' al archivo o directorio.
    ''' </summary>
    <Extension> Public Function CmlComponentsDictionary(file As FileSystemInfo) As StringDictionary(Of CmlComponent)
        Return file.CmlComponentsGroups.CmlComponentsDictionary
    End Function

    ''' <summary>
    ''' El motor que se obtiene de las cabeceras correspondientes
    ''' al archivo o directorio indicado. Se busca en primer lugar
    ''' el archivo .sydadexXML propio, y luego se sube por los
    ''' directorios padre
    ''' </summary>
    <Extension> Public Function EngineContextHeader(file As FileSystemInfo, Optional root As IO.DirectoryInfo = Nothing) As IEngineContext
        Dim dics = AllHeaders(file, root).ToList
        Dim r As New EngineContext
        Return file.Fill(Of IEngineContext)(r, dics)
    End Function

    ''' <summary>
    ''' El motor que se define propiamente en el archivo .sydadexXML
    ''' al cual denominamos cabecera. No se tienen en cuenta
    ''' propiedades de cabeceras superiores.
    ''' </summary>
    <Extension> Public Function OwnEngineContextHeader(file As FileSystemInfo) As IEngineContext
        Dim dic = file.HeaderFile.TrySydadexXmlHeader
        If dic Is Nothing Then Return Nothing
        Dim r As New EngineContext
        Return file.Fill(Of IEngineContext)(r, {dic})
    End Function

    <Extension> Private Function Fill(Of T)(file As FileSystemInfo,
                                            instance As T,
                                            dics As IEnumerable(Of ExpressionDictionary)) As T
        ' For each property, the first dictionary holding its name wins. Since the headers come
        ' nearest first, a closer header overrides its ancestors.
        Dim props = instance.GetType.GetProperties.ToList
        For Each prop In props
            For Each dic In dics
                If dic.ContainsKey(prop.Name) Then
                    Dim value As Object = dic.GetItem(prop.Name, prop.PropertyType)
                    prop.Set(instance, value)
                    Exit For
                End If
            Next
        Next
        Return instance
    End Function

    ''' <summary>
    ''' El contexto del documento dado recorriendo los directores hasta
    ''' la carpeta especificada en root o el working directory
    ''' </summary>
    <Extension> Public Function EngineContext(carpeta As FileSystemInfo,
                                              Optional root As IO.DirectoryInfo = Nothing) As EngineContext

        Dim r = CType(carpeta.EngineContextHeader(root), EngineContext)
        ' The header values are read first and the environment is applied after them.
        r.FillWith(Config.Common.Environment)
        Dim rootReplacement = carpeta.RootReplacement
        If rootReplacement IsNot Nothing Then r.Replacements = r.Replacements.Attach(rootReplacement)
        If r.CatalogFile IsNot Nothing Then
            Dim cat = r?.FirstCatalog
            cat = r.CatalogFile.SydadexDeserialize(Of ICatalog)
            ' The catalog from CatalogFile replaces any catalog list the headers set. Its
            ' DataSource is used only when no Connection was set already.
            r.Catalogs = {cat}
            If r.Connection Is Nothing And cat IsNot Nothing Then
                r.Connection = cat.DataSource
            End If
        End If
        Return r
    End Function

    ''' <summary>
    ''' Si este archivo o directorio cuelga de un git o de la raiz
    ''' del disco, retorna el patron de reemplazo 'root' con la ruta
    ''' de ese directorio
    ''' </summary>
    <Obsolete("Creo que se debe eliminar")>
    <Extension> Public Function RootReplacement(fs As FileSystemInfo) As Replacement
        Dim root = fs.RootDirectory
        If root IsNot Nothing Then
            Return New Replacement(RootReplacementName, root.FullName)
        Else
            Return Nothing
        End If
    End Function

    <Extension> Public Function RootDirectory(fs As FileSystemInfo) As DirectoryInfo
        ' Starts at the containing folder for a file. The result is the nearest git directory
        ' going upwards, or the top of the drive if none is found.
        Dim actual As DirectoryInfo = If(TypeOf fs Is FileInfo,
                                         DirectCast(fs, FileInfo).ParentDirectory,
                                         DirectCast(fs, DirectoryInfo))
        Do While (True)
            If actual.IsGitDirectory Then Return actual
            If actual.Parent Is Nothing Then Return actual
            actual = actual.Parent
        Loop
    End Function

    ''' <summary>
    ''' Abre el archivo dado con el editor de texto asociado a la
    ''' configuracion
    ''' </summary>
    ''' <param name="fs">El archivo que se desea abrir</param>
    <Extension> Public Sub OpenWithTextEditor(fs As FileSystemInfo)
        Dim editor = Files.DefaultTextEditor
        ' Nothing happens for a missing file. With no editor configured, the editor's web page is
        ' opened instead of the file.
        If fs.Exists Then
            If editor Is Nothing Then
                ExtensionesDeFileInfo.Start("https://code.visualstudio.com/".ToUri)
            Else
                ' The path is double quoted so a path with spaces reaches the editor as one
                ' argument.
                ExtensionesDeFileInfo.Start(editor, fs.FullName.EntrecomillaDoble())
            End If
        End If
    End Sub

    Private Iterator Function AllHeaders(fi As FileSystemInfo, Optional root As IO.DirectoryInfo = Nothing) As IEnumerable(Of ExpressionDictionary)
        For Each headerFile As FileInfo In AllHeaderFiles(fi, root)
            Dim dic = headerFile.TrySydadexXmlHeader
            If dic IsNot Nothing Then Yield dic
        Next
    End Function

    ''' <summary>
    ''' Yields header files nearest first. With a root, the root's own header is still yielded
    ''' before the walk stops, and only a directory can match the root. Without a root, or with a
    ''' root that is not an ancestor, the walk runs to the top of the drive.
    ''' </summary>
    Friend Iterator Function AllHeaderFiles(fi As FileSystemInfo, Optional root As IO.DirectoryInfo = Nothing) As IEnumerable(Of FileInfo)
        Do While fi IsNot Nothing
            Dim header = fi.HeaderFile
            If header.Exists Then Yield header
            If root IsNot Nothing AndAlso TypeOf fi Is DirectoryInfo AndAlso root.EsIgualA(DirectCast(fi, DirectoryInfo)) Then
                fi = Nothing
            Else
                fi = fi.ParentDirectory
            End If
        Loop
    End Function

    <Extension> Public Iterator Function Authorizations(fi As FileSystemInfo) As IEnumerable(Of IAuthorization)
        If fi Is Nothing Then Return
        ' The recursion climbs to the top of the tree before yielding anything, so rules come out
        ' outermost folder first and the item's own rules last. Ancestor rules are yielded even
        ' when the item itself does not exist.
        For Each auth In Authorizations(fi.ParentDirectory)
            Yield auth
        Next
        If fi.Exists Then
            For Each auth In fi.AutorizacionesPropias.EmptyIfNull
                Yield auth
            Next
        End If
    End Function

    <Extension> Private Iterator Function ParentWebDirectories(fi As FileSystemInfo) As IEnumerable(Of FileSystemInfo)
        ' Yields the outermost folder first and the item itself last. Climbing stops at a web root
        ' directory, but that web root is still yielded.
        Dim parent = fi.ParentDirectory
        If parent IsNot Nothing AndAlso Not IsWebRoot(fi) Then
            For Each d In ParentWebDirectories(parent)
                Yield d
            Next
        End If
        Yield fi
    End Function
End Module
