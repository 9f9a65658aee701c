Imports System.IO
Imports Sydadex.Sql
Imports Sydadex.Sql.Models

''' <summary>
''' Clase de métodos de extensión para la clase DirectoryInfo
''' </summary>
''' <remarks></remarks>
Public Module ExtensionesDeDirectoryInfo

  ''' <summary>
  ''' Devuelve todos los ficheros VISIBLES (no ocultos ni de sistema) de este directorio y subdirectorios también visibles.
  ''' </summary>
  ''' <param name="dir">Directorio del que obtener los ficheros</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Runtime.CompilerServices.Extension>
  Public Function GetAllVisibleFiles(
      dir As DirectoryInfo) As IEnumerable(Of FileInfo)
    ' Delegates with FileExtensions.All, so the visibility filter and the full-path ordering of
    ' the two-argument overload still apply.
    Return GetAllVisibleFiles(dir, FileExtensions.All)
  End Function


  ''' <summary>
  ''' Devuelve todos los ficheros VISIBLES (no ocultos ni de sistema) de este directorio y subdirectorios también visibles.
  ''' </summary>
  ''' <param name="dir">Directorio del que obtener los ficheros</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Runtime.CompilerServices.Extension>
  Public Function GetAllVisibleFiles(
                                        dir As DirectoryInfo,
      ext As FileExtensions) As IEnumerable(Of FileInfo)
    ' A subfolder that cannot be read is skipped. Any other failure while listing gives an empty
    ' result.
    Try
      ' Only each file's own Hidden() is tested. The list is built at once and sorted by full
      ' path, so repeated calls return the same order.
      Return dir.GetFiles(ext.Pattern, New EnumerationOptions With {.RecurseSubdirectories = True, .IgnoreInaccessible = True, .AttributesToSkip = 0, .MatchType = MatchType.Win32}).Where(Function(f) Not f.Hidden()).OrderBy(Function(f) f.FullName).ToList()
    Catch ex As Exception
      ' Returns an empty array, not Nothing, so callers can enumerate without a null check.
      Return {}
    End Try
  End Function

  ''' <summary>
  ''' Abre el explorador de archivos de windows en la carpeta especificada
  ''' </summary>
  ''' <param name="di">Carpeta a abrir</param>
  ''' <remarks></remarks>
  <Runtime.CompilerServices.Extension>
  Public Sub AbrirUbicacion(
      di As DirectoryInfo)
    ' An error starting the process is shown through Box and does not reach the caller.
    Try
      Process.Start("explorer.exe", di.FullName)
    Catch ex As Exception
      UserInteraction.Box(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Opens the folder in the file explorer (AbrirUbicacion).
  ''' </summary>
  <Runtime.CompilerServices.Extension>
  Public Sub OpenInExplorer(di As DirectoryInfo)
    AbrirUbicacion(di)
  End Sub


  ''' <summary>
  ''' Elimina el directorio de forma recursiva
  ''' </summary>
  ''' <param name="dir">Directorio a eliminar</param>  
  ''' <remarks>Antes de eliminarlo, pide confirmación al usuario.</remarks>
  <Runtime.CompilerServices.Extension>
  Public Sub EliminarDirectorioPidiendoConfirmación(
      dir As DirectoryInfo)
    ' Refresh first so Exists reflects the disk now rather than the value cached when the instance
    ' was created. A missing folder shows no prompt.
    dir.Refresh()
    If dir.Exists Then
      Dim sb As New System.Text.StringBuilder()
      sb.Append(dir.FullName)
      sb.AppendLine()
      sb.AppendLine(Language.Literals.DeleteDirectoryConfirmation)
      If UserInteraction.BoxCancelable(sb.ToString()) Then EliminarDirectorioSinPreguntar(dir)
    End If
  End Sub

  ''' <summary>
  ''' Elimina el directorio de forma recursiva
  ''' </summary>
  ''' <param name="dir">Directorio a eliminar</param>  
  ''' <remarks>No pide confirmación al usuario.</remarks>
  <Runtime.CompilerServices.Extension>
  Public Sub EliminarDirectorioSinPreguntar(
      dir As DirectoryInfo)

    ' Failures are reported through Box and swallowed, so the caller cannot tell from this call
    ' whether the folder was removed.
    Try
      dir.DeleteIfExists()
    Catch ex As Exception
      UserInteraction.Box(ex)
    End Try
    ' Refresh afterwards so later reads of Exists on this instance reflect the outcome.
    dir.Refresh()
  End Sub


  ''' <summary>
  ''' Comprueba recursivamente que dos directorios contengan los mismos ficheros/directorios
  ''' </summary>
  ''' <param name="dir1">Primer directorio a comprobar</param>
  ''' <param name="dir2">Segundo directorio a comprobar</param>
  ''' <remarks></remarks>
  <Runtime.CompilerServices.Extension>
  Public Sub AssertIdenticalTo(dir1 As DirectoryInfo, dir2 As DirectoryInfo)
    ' Counts are compared before names, so a folder with a different number of entries fails fast.
    ' Only direct children are counted at each level, and deeper levels are checked by the
    ' recursion.
    If dir1.GetFiles.Count <> dir2.GetFiles.Count Then _
      Throw New SydadexException(String.Format(Language.Literals.HasDiferentFilesCountDotParameterBetweenParentheses, dir1.FullName))
    If dir1.GetDirectories.Count <> dir2.GetDirectories.Count Then _
          Throw New SydadexException(String.Format(Language.Literals.HasDiferentSubfoldersCountDotParameterBetweenParentheses, dir1.FullName))
    ' Each file of dir1 must exist in dir2 under the same name with the same Md5Hash. Together
    ' with the equal counts, this makes the file names at this level match one to one.
    For Each f In dir1.GetFiles
      Dim f2 = dir2.Combine(f.Name)
      If Not f2.Exists Then _
        Throw New SydadexException(Language.Literals.FileNotExistsColon + " " + f2.FullName)
      If f.Md5Hash <> f2.Md5Hash Then _
            Throw New SydadexException(String.Format(Language.Literals.FileNotEqualParameterExceptionMessage, f.FullName))
    Next
    For Each dir11 In dir1.GetDirectories
      Dim dir22 = dir2.CombineDirectory(dir11.Name)
      If Not dir22.Exists Then _
        Throw New SydadexException(Language.Literals.DirectoryNotFoundExceptionMessage + " " + dir22.FullName)
      AssertIdenticalTo(dir22, dir11)
    Next
  End Sub

  ''' <summary>
  ''' Comprueba si el directorio contiene el fichero especificado
  ''' </summary>
  ''' <param name="dir">Directorio a comprobar</param>
  ''' <param name="filename">Nombre del fichero a buscar</param>
  ''' <returns>True si el fichero existe en el directorio</returns>
  ''' <remarks></remarks>
  <Runtime.CompilerServices.Extension>
  Public Function ExistsFile(dir As DirectoryInfo, filename As String) As Boolean
    ' A dir of Nothing gives False instead of an exception.
    Return Not dir Is Nothing AndAlso dir.Combine(filename).Exists
  End Function


  ''' <summary>
  ''' Busca un fichero en la ruta especificada. Si no lo encuentra, va subiendo por los directorios padre 
  ''' hasta llegar a la raiz del sistema de ficheros.
  ''' </summary>
  ''' <param name="dir">Directorio donde comenzar a buscar el fichero.</param>
  ''' <param name="filename">Nombre del archivo a buscar. Ej: "jquery.min.js".</param>
  ''' <returns>FileInfo del archivo buscado, o Nothing si el archivo no se encuentra en ningún directorio padre.</returns>
  ''' <remarks></remarks>
  <Runtime.CompilerServices.Extension>
  Public Function FindOut(dir As DirectoryInfo, filename As String) As FileInfo
    ' Walks upwards until Parent is Nothing, past the root. The nearest folder that holds filename
    ' wins.
    While Not dir Is Nothing
      Dim file = dir.Combine(filename)
      If file.Exists Then Return file
      dir = dir.Parent
    End While
    Return Nothing
  End Function

  ''' <summary>
  ''' Devuelve la ruta relativa de un fichero respecto al directorio actual, utilizando en caso de ser necesario ..\
  ''' </summary>
  ''' <param name="carpeta">Carpeta base para obtener la ruta relativa.</param>
  ''' <param name="fichero">Fichero del cual se obtendrá la ruta relativa.</param>
  ''' <returns>Ruta relativa del fichero.</returns>
  <Runtime.CompilerServices.Extension()>
  Public Function UrlRelativa(carpeta As DirectoryInfo, fichero As FileInfo) As String
    ' Same result as RutaRelativa with "/" separators, e.g. "..\img\a.png" becomes "../img/a.png".
    Return RutaRelativa(carpeta, fichero).Replace("\", "/")
  End Function

  ''' <summary>
  ''' Devuelve la ruta relativa de un fichero respecto al directorio actual, utilizando en caso de ser necesario ..\
  ''' </summary>
  ''' <param name="carpeta">Carpeta base para obtener la ruta relativa.</param>
  ''' <param name="fichero">Fichero del cual se obtendrá la ruta relativa.</param>
  ''' <returns>Ruta relativa del fichero.</returns>
  <Runtime.CompilerServices.Extension()>
  Public Function RutaRelativa(carpeta As DirectoryInfo, fichero As FileInfo) As String
    ' The folder part always ends in "\" or is empty, so the file name can be appended directly.
    Return RutaRelativa(carpeta, fichero.Directory) + fichero.Name
  End Function


  ''' <summary>
  ''' Devuelve la ruta relativa de un directorio a otro.
  ''' </summary>
  ''' <param name="carpeta">Carpeta base para obtener la ruta relativa.</param>
  ''' <param name="subcarpeta">Subcarpeta de la cual obtener la ruta relativa.</param>
  ''' <returns>Ruta relativa del directorio al directorio.</returns>
  <Runtime.CompilerServices.Extension()>
  Public Function RutaRelativa(carpeta As DirectoryInfo, subcarpeta As DirectoryInfo) As String
    ' Climbs from carpeta until it contains subcarpeta, adding one "..\" per step. Example:
    ' carpeta C:\a\b and subcarpeta C:\a\c give "..\" + "c\" = "..\c\".
    Dim bases = String.Empty
    While Not carpeta Is Nothing AndAlso Not carpeta.Contains(subcarpeta)
      carpeta = carpeta.Parent
      bases = "..\" + bases
    End While

    ' With no common ancestor, for example on another drive, the result is the absolute path of
    ' subcarpeta with exactly one trailing "\".
    If carpeta Is Nothing Then
      Return subcarpeta.FullName.TrimEnd("\"c) + "\"
    ElseIf carpeta.EsIgualA(subcarpeta) Then
      ' The result is only the "..\" prefix, which is empty when both folders are the same from
      ' the start.
      Return bases
    Else
      ' Trimming keeps Substring(Length + 1) right for roots whose FullName already ends in "\".
      ' Example: "C:\" is trimmed to "C:", and "C:\x".Substring(3) gives "x".
      Dim rutacarpeta = carpeta.FullName.TrimEnd("\"c)
      Dim rutasub = subcarpeta.FullName.Substring(rutacarpeta.Length + 1)
      Return bases + rutasub.Replace(Path.DirectorySeparatorChar, "\"c) + "\"
    End If
  End Function

  ''' <summary>
  ''' Obtiene todos los ficheros de la carpeta que encajen con alguno de los patrones aportados.
  ''' </summary>
  ''' <param name="carpeta">Carpeta a buscar.</param>
  ''' <param name="patterns">Patrones de búsqueda de los archivos. Ej: {"*.html", "*.htm"}</param>
  ''' <returns>Listado de ficheros que encajan en alguno de los patrones especificados.</returns>
  <Runtime.CompilerServices.Extension()>
  Public Function GetFilesTopDirectory(carpeta As DirectoryInfo, patterns As IEnumerable(Of String)) As IEnumerable(Of FileInfo)
    ' A file that matches more than one pattern appears once per matching pattern. The combined
    ' list is ordered by Name.
    Dim lst As New List(Of FileInfo)
    For Each patt In patterns
      lst.AddRange(GetFilesTopDirectory(carpeta, patt))
    Next
    Return lst.OrderBy(Function(f) f.Name)
  End Function


  ''' <summary>
  ''' Devuelve los archivos del directorio (sin buscar recursivamente en los subdirectorios) que encajen con el patrón especificado.
  ''' </summary>
  ''' <param name="carpeta">Carpeta donde buscar los archivos.</param>
  ''' <param name="pattern">Patrón de búsqueda de los ficheros.</param>
  ''' <returns>Listado de ficheros que encajan con el patrón especificado.</returns>
  <Runtime.CompilerServices.Extension()>
  Public Function GetFilesTopDirectory(carpeta As DirectoryInfo, pattern As String) As IEnumerable(Of FileInfo)
    ' A Nothing or no-longer-existing folder gives an empty result instead of an exception.
    If Not carpeta Is Nothing Then
      If carpeta.ExistsNow Then
        Return carpeta.GetFiles(pattern, SearchOption.TopDirectoryOnly)
      End If
    End If
    Return {}
  End Function

  ''' <summary>
  ''' Devuelve los archivos de forma recursiva dentro de la carpeta y de sus subcarpetas que encajen el el patrón especificado.
  ''' </summary>
  ''' <param name="carpeta">Carpeta base donde buscar recusrivamente los archivos.</param>
  ''' <param name="pattern">Patrón de búsqueda de los ficheros.</param>
  ''' <returns>Listado de ficheros que encajan en el patrón especificado.</returns>
  ''' <remarks></remarks>
  <Runtime.CompilerServices.Extension()>
  Public Function GetFilesAllDirectories(carpeta As DirectoryInfo, Optional pattern As String = "*.*") As IEnumerable(Of FileInfo)
    ' Refresh so Exists reflects the disk now and not a cached value.
    If Not carpeta Is Nothing Then carpeta.Refresh()
    If Not carpeta Is Nothing AndAlso carpeta.Exists Then
      Return carpeta.GetFiles(pattern, SearchOption.AllDirectories)
    End If
    Return {}
  End Function

  ''' <summary>
  ''' Devuelve los archivos de forma recursiva dentro de la carpeta y de sus subcarpetas que encajen el el patrón especificado.
  ''' </summary>
  ''' <param name="carpeta">Carpeta base donde buscar recusrivamente los archivos.</param>
  ''' <param name="ext">Patrón de extensiones de búsqueda de los ficheros.</param>
  ''' <returns>Listado de ficheros que encajan en el patrón especificado.</returns>
  ''' <remarks></remarks>
  <Runtime.CompilerServices.Extension()>
  Public Function GetFilesAllDirectories(carpeta As DirectoryInfo, ext As FileExtensions) As IEnumerable(Of FileInfo)
    Return carpeta.GetFilesAllDirectories(ext.Pattern())
  End Function

  ''' <summary>
  ''' Devuelve los archivos de forma recursiva dentro de la carpeta y de sus subcarpetas que encajen el el patrón especificado.
  ''' </summary>
  ''' <param name="carpeta">Carpeta base donde buscar recusrivamente los archivos.</param>
  ''' <param name="extensions">Patrones de búsqueda de los ficheros.</param>
  ''' <returns>Listado de ficheros que encajan en el patrón especificado.</returns>
  ''' <remarks></remarks>
  <Runtime.CompilerServices.Extension()>
  Public Function GetFilesAllDirectories(carpeta As DirectoryInfo, extensions As FileExtensions()) As IEnumerable(Of FileInfo)
    Dim lst As New List(Of FileInfo)
    ' EmptyIfNull makes a Nothing array yield an empty list. Results are appended per extension in
    ' array order without sorting, and a file that matches several extensions is repeated.
    For Each ext In extensions.EmptyIfNull
      lst.AddRange(carpeta.GetFilesAllDirectories(ext))
    Next
    Return lst
  End Function

  ''' <summary>
  ''' Busca el siguiente nombre de fichero disponible, en el que el archivo no existe en el directorio
  ''' </summary>
  ''' <remarks>Si se intenta guardar un fichero con la intención de no sobreescribir un existente, puede no existir
  ''' el nombre original pero sí uno modificado. 
  ''' Por ello, si se pasa "foto.jpg" como nombre y existe en la ruta C:\IMAGENES, devolverá por ejemplo "foto (3).jpg" en el 
  ''' caso de que los archivos "foto.jpg", "foto (1).jpg", "foto (2).jpg" ya existan. </remarks>
  <Runtime.CompilerServices.Extension()>
  Public Function FindAvailableFileName(directory As DirectoryInfo,
       fileName As String, extension As FileExtensions) As FileInfo
    ' The enum's ToString() is used as the extension text, so the member name becomes the
    ' extension.
    Return directory.FindAvailableFileName(fileName, extension.ToString())
  End Function

  ''' <summary>
  ''' Busca el siguiente nombre de fichero disponible, en el que el archivo no existe en el directorio
  ''' </summary>
  ''' <remarks>Si se intenta guardar un fichero con la intención de no sobreescribir un existente, puede no existir
  ''' el nombre original pero sí uno modificado. 
  ''' Por ello, si se pasa "foto.jpg" como nombre y existe en la ruta C:\IMAGENES, devolverá por ejemplo "foto (3).jpg" en el 
  ''' caso de que los archivos "foto.jpg", "foto (1).jpg", "foto (2).jpg" ya existan. </remarks>
  <Runtime.CompilerServices.Extension()>
  Public Function FindAvailableFileName(directory As DirectoryInfo,
           fileName As String, extension As String) As FileInfo
    ' Accepts "jpg" or ".jpg". Leading dots are removed so "*.{0}" and "{0}.{1}" never produce a
    ' doubled dot.
    extension = extension.TrimStart("."c)
    ' Only files with this extension directly in this folder count as names already taken.
    ' Subfolders are not searched.
    Dim array = directory.GetFilesTopDirectory(String.Format("*.{0}", extension))
    ' "{{0}}" escapes to a literal "{0}", so for "foto" the pattern becomes "foto ({0})", which
    ' NextAvaliableName fills with a number.
    Dim pattern = String.Format("{0} ({{0}})", fileName)
    Dim newName = array.NextAvaliableName(Function(f) f.NameWithoutExtension(), fileName, pattern)
    Return directory.Combine(String.Format("{0}.{1}", newName, extension))
  End Function

  ''' <summary>
  ''' Combina el directorio con el nombre indicado y la extensión por defecto del tipo de fichero.
  ''' </summary>
  ''' <param name="dir">Directorio base.</param>
  ''' <param name="nombre">Nombre del fichero sin extensión.</param>
  ''' <param name="ext">Tipo de fichero cuya extensión por defecto se añade.</param>
  ''' <returns>Fichero resultante.</returns>
  <Runtime.CompilerServices.Extension()>
  Public Function Combine(dir As DirectoryInfo, nombre As String, ext As FileExtensions) As FileInfo
    ' ext.DefaultExtension() is appended unchanged, so nombre is expected without an extension.
    Return dir.Combine(nombre + ext.DefaultExtension())
  End Function

  ''' <summary>
  ''' Devuelve true si el directorio está vacío o sólo contiene directorios vacíos
  ''' </summary>
  ''' <param name="dir">Directorio a comprobar.</param>
  <Runtime.CompilerServices.Extension()>
  Public Function IsEmpty(dir As DirectoryInfo) As Boolean
    ' True when no file exists at any depth and every subfolder is empty in the same sense.
    Return dir.GetFilesAllDirectories("*").Count = 0 AndAlso dir.GetDirectories.All(Function(d) d.IsEmpty)
  End Function

  ''' <summary>
  ''' Obtiene la ruta relativa de un directorio respecto a otro. O Nothing en caso de que el directorio no caiga en el árbol de la carpeta padre.
  ''' </summary>
  ''' <param name="carpeta">Carpeta padre</param>
  ''' <param name="dir">Directorio del cual obtener la ruta relativa.</param>
  ''' <returns>Ruta relativa o Nothing.</returns>
  <Runtime.CompilerServices.Extension()>
  Public Function RutaRelativaONada(carpeta As DirectoryInfo, dir As DirectoryInfo) As String
    Return carpeta.RutaRelativaONada(If(dir Is Nothing, Nothing, dir.FullName))
  End Function

  ''' <summary>
  ''' Obtiene la ruta relativa de un directorio respecto a otro. O Nothing en caso de que el fichero no esté dentro de la carpeta especificada de forma recursiva.
  ''' </summary>
  ''' <param name="carpeta">Carpeta padre.</param>
  ''' <param name="file">Fichero del cual obtener la ruta relativa.</param>
  ''' <returns>Ruta relativa o Nothing.</returns>
  <Runtime.CompilerServices.Extension()>
  Public Function RutaRelativaONada(carpeta As DirectoryInfo, file As FileInfo) As String
    Return carpeta.RutaRelativaONada(If(file Is Nothing, Nothing, file.FullName))
  End Function

  ''' <summary>
  ''' Obtiene la ruta relativa de un directorio respecto a otro. O Nothing en caso de que el directorio no esté dentro de la carpeta especificada.
  ''' </summary>
  ''' <param name="carpeta">Carpeta padre.</param>
  ''' <param name="absoltePath">Ruta a la cual obtener la ruta relativa.</param>
  ''' <returns>Ruta relativa o Nothing.</returns>
  <Runtime.CompilerServices.Extension()>
  Private Function RutaRelativaONada(carpeta As DirectoryInfo, absoltePath As String) As String
    ' A path of Nothing gives Nothing. A path outside carpeta gives String.Empty.
    If absoltePath Is Nothing Then Return Nothing
    Dim ruta1 = carpeta.FullName
    ' Trim so that roots ending in "\" and ordinary folders are both compared against exactly one
    ' separator.
    ruta1 = ruta1.TrimEnd("\"c)
    ' The comparison ignores case through ToUpperInvariant. The "\" suffix stops C:\ab from
    ' counting as inside C:\a. Example: carpeta C:\a and path C:\A\x\y.txt return "x\y.txt".
    If absoltePath.ToUpperInvariant().StartsWith(ruta1.ToUpperInvariant() + "\") Then
      ' Length + 1 skips the separator, and the path keeps its original casing.
      Return absoltePath.Substring(ruta1.Length + 1)
    End If
    Return String.Empty
  End Function


  ''' <summary>
  ''' Elimina los directorios vacíos recursivamente. Es decir, elimina los subdirectorios vacíos y los que quedan vacíos después.
  ''' </summary>
  ''' <param name="dir">Carpeta donde buscar directorios vacíos que eliminar.</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Runtime.CompilerServices.Extension()>
  Public Function DeleteEmptyDirectories(ByVal dir As DirectoryInfo) As Integer
    ' Returns how many folders were deleted, including dir itself.
    Dim dels = 0
    ' Children are handled first, so a folder that becomes empty once its children are gone is
    ' deleted in the same pass.
    For Each d In dir.GetDirectories
      dels += d.DeleteEmptyDirectories
    Next
    If dir.IsEmptyDirectory Then
      dir.Delete()
      dels += 1
    End If
    Return dels
  End Function


  ''' <summary>
  ''' Devuelve True si el directorio está completamente vacío.
  ''' </summary>
  ''' <param name="dir">Directorio a comprobar.</param>
  ''' <returns>True si el directorio está vacío.</returns>
  ''' <remarks></remarks>
  <Runtime.CompilerServices.Extension()>
  Public Function IsEmptyDirectory(dir As DirectoryInfo) As Boolean
    ' Refresh before listing. Only direct contents are checked.
    dir.Refresh()
    Return dir.GetDirectories.Count = 0 And dir.GetFiles.Count = 0
  End Function


  ''' <summary>
  ''' Elimina todas las carpetas y archivos del directorio sin eliminar el directorio
  ''' </summary>
  ''' <param name="dir">Directorio a vaciar.</param>
  ''' <remarks></remarks>
  <Runtime.CompilerServices.Extension()>
  Public Sub EmptyDirectory(dir As DirectoryInfo)
    ' Files go first, then subfolders, and dir itself is kept. A delete that throws stops the loop
    ' and leaves the remaining entries in place.
    For Each f In dir.GetFiles
      f.Delete()
    Next
    For Each dir2 In dir.GetDirectories
      dir2.DeleteIfExists()
    Next
  End Sub


  <Runtime.CompilerServices.Extension()>
  Public Function WebPages(dir As DirectoryInfo) As IEnumerable(Of FileInfo)
    ' Only CXML files whose Route() is not Nothing count as web pages.
    Return dir.GetFilesAllDirectories(FileExtensions.CXML.Pattern()) _
          .Where(Function(file) file.Route().HasValue)
  End Function

  ''' <summary>
  ''' Obtiene el listado de carpetas de recursos 
  ''' </summary>
  ''' <param name="dir">Carpeta base donde buscar las carpetas de recursos.</param>
  ''' <returns>Listado de carpetas de recursos encontradas.</returns>
  ''' <remarks></remarks>
  <Runtime.CompilerServices.Extension()>
  Public Function ResourcesDirectories(dir As DirectoryInfo) As IEnumerable(Of DirectoryInfo)
    Return dir.AllVisibleDirectories() _
    .Where(Function(d) d.IsResourcesDirectory)
  End Function


  ''' <summary>
  ''' Obtiene la carpeta que contiene el archivo web más próximo entre la carpeta indicada y todas sus carpetas padre hasta
  ''' llegar a la raíz del sistema de archivos. La búsqueda asciende por las carpetas padre hasta encontrar un archivo 
  ''' Directory.config. Si no se encuentra, devuelve Nothing.
  ''' </summary>
  ''' <param name="dir">Carpeta desde la que comenzar a buscar un archivo web</param>
  ''' <returns>La carpeta que contiene el archivo web más próximo en la jerarquía de carpetas de la ruta de la carpeta especificada.
  ''' En caso de no existir ningún archivo web en ninguna carpeta padre hasta la raíz, devuelve Nothing.</returns>
  <Runtime.CompilerServices.Extension()>
  Public Function FindOutCxmlWebDirectory(dir As DirectoryInfo) As DirectoryInfo
    ' Returns Nothing when no folder up to the root holds the file.
    Dim file = dir.FindOut("directory.config")
    Return If(file Is Nothing, Nothing, file.Directory)
  End Function


  ''' <summary>
  ''' Obtiene las carpetas de recursos del directorio especificado
  ''' </summary>
  ''' <param name="dir">Carpeta donde buscar las carpetas de recursos.</param>
  ''' <returns>Listado de carpetas de recursos del directorio.</returns>
  ''' <remarks></remarks>
  <Runtime.CompilerServices.Extension()>
  Public Function GetResourcesDirectories(dir As DirectoryInfo) As IEnumerable(Of DirectoryInfo)
    ' Searches direct children only, unlike ResourcesDirectories, which goes through all visible
    ' subfolders.
    Return dir.GetDirectories.Where(Function(d) d.IsResourcesDirectory)
  End Function

  ''' <summary>
  ''' Devuelve los cabeceros yaml de todos los archivos de la carpeta web especificada.
  ''' </summary>
  ''' <param name="dir">Carpeta para la cual obtener los cabeceros yaml de todos sus archivos web.</param>
  ''' <returns>Listado de todos los recursos XAML del directorio web.</returns>
  ''' <remarks></remarks>
  <Runtime.CompilerServices.Extension()>
  Public Function ComponentsFromAllFilesHeaders(dir As DirectoryInfo) As IEnumerable(Of FileInfo)
    ' Files with no Template or no Template.File are skipped. Distinct runs on FullName strings,
    ' so a template shared by several files is returned once.
    Return dir.GetFilesAllDirectories() _
    .Select(Function(d) New With {.File = d, .Header = d.Template?.File}) _
    .Where(Function(a) a.Header IsNot Nothing) _
    .Select(Function(a) a.Header.FullName) _
    .Distinct() _
    .Select(Function(f) f.ToFileInfo())
  End Function

  <Runtime.CompilerServices.Extension()>
  Public Function GetResponse(
                                   dir As DirectoryInfo,
                                   path As String, postData As Collections.Specialized.NameValueCollection,
                                   user As AuthenticatedUser) As Net.Http.HttpResponseMessage
    ' A new SiteRouter is built on every call, and the request always uses HttpMethod.Post.
    Dim server As New SiteRouter(dir)
    Dim req = New ServerRequest(path.ToUri(), postData, Net.Http.HttpMethod.Post, user)
    Return server.GetResponse(req, True)
  End Function

  <Runtime.CompilerServices.Extension()>
  Public Function GetResponse(
      dir As DirectoryInfo,
      req As ServerRequest) As Net.Http.HttpResponseMessage
    Dim server As New SiteRouter(dir)
    Return server.GetResponse(req, True)
  End Function


  <Runtime.CompilerServices.Extension()>
  Public Function ToSiteServer(
      dir As DirectoryInfo) As SiteRouter
    Return New SiteRouter(dir)
  End Function

  <Runtime.CompilerServices.Extension()>
  Public Function PathRelativo(
      base As DirectoryInfo, fileinfo As FileInfo) As String
    Return base.RelativePath(fileinfo)
  End Function

  <Runtime.CompilerServices.Extension()>
  Public Function MonthlyDirectory(dir As DirectoryInfo) As DirectoryInfo
    ' The name joins the computer name and today's ToYYYYMM, giving each machine one folder per
    ' month.
    Dim d = If(dir Is Nothing, Nothing, dir.CombineDirectory(String.Format("{0} {1}", Device.ComputerName(), Date.Today.ToYYYYMM())))
    d.CreateIfNotExists()
    Return d
  End Function

  Private _IsoDateFile As String = ""
  <Runtime.CompilerServices.Extension()>
  Public Function IsoDateFile(dir As DirectoryInfo) As FileInfo
    Dim fn = String.Format("{0}.txt", Date.Now.IsoDateForFilename())
    ' The module field holds the last name returned for any folder. A repeat of that name waits
    ' 100 ms and retries recursively until a different name comes out.
    If fn = _IsoDateFile Then
      System.Threading.Thread.Sleep(100)
      Return dir.IsoDateFile()
    Else
      _IsoDateFile = fn
      Return dir.Combine(fn)
    End If
  End Function


  ''' <summary>
  ''' Obtiene la ubicación a un directorio dentro de la ruta de la petición y las Carpetas de Asociación
  ''' </summary>
  ''' <param name="dir">Directorio a partir del cual obtener la ruta interna.</param>
  ''' <returns>Ubicación obtenida.</returns>
  ''' <remarks></remarks>
  <Runtime.CompilerServices.Extension()>
  Public Function ToLocation(dir As DirectoryInfo) As DirectoryLocation
    Return New DirectoryLocation(dir)
  End Function


  ''' <summary>
  ''' Sustituye el directorio de destino por el directorio indicado.
  ''' </summary>
  ''' <param name="source">Directorio de origen</param>
  ''' <param name="target">Directorio de destino el cual será reemplazado.</param>
  ''' <remarks></remarks>
  <Runtime.CompilerServices.Extension>
  Public Sub Move(source As DirectoryInfo, target As DirectoryInfo)
    ' target.FullName must not exist yet, because MoveTo throws otherwise.
    source.MoveTo(target.FullName)
  End Sub


  <Runtime.CompilerServices.Extension()>
  Public Sub TryDeleteAndMove(
                                 target As DirectoryInfo, source As DirectoryInfo)
    ' The target is deleted first because a folder is not moved onto an existing one. The move
    ' goes by path, so source still names where it was, and a failed move throws and keeps it.
    target.DeleteIfExists()
    IO.Directory.Move(source.FullName, target.FullName)
    source.DeleteIfExists()
  End Sub


  <Runtime.CompilerServices.Extension()>
  Public Sub TryMove(
                          source As DirectoryInfo, target As DirectoryInfo)
    ' Failures go to [Try] instead of being thrown to the caller.
    [Try](Sub() source.MoveTo(target.FullName))
  End Sub


  <Runtime.CompilerServices.Extension()>
  Public Function CreateTempDirectory(dir As DirectoryInfo) As DirectoryInfo
    ' The "temp-" prefix plus CreateGuid(12) gives a random folder name under dir.
    Return dir.CombineExistingDirectory("temp-" + Maths.CreateGuid(12))
  End Function

  <Runtime.CompilerServices.Extension()>
  Public Function GetTempFile(dir As DirectoryInfo, extension As String) As FileInfo
    ' Counts attempts. A collision on the 12th random name throws, so at most 12 names are tried.
    Dim onlyOneAttemp = 0
    Dim f As FileInfo
    Do
      ' Leading dots are trimmed so ".tmp" and "tmp" both give a name like "xxxxxxxx.tmp".
      f = dir.Combine(String.Format("{0}.{1}", Maths.CreateGuid(8), extension.TrimStart("."c)))
      If f.Exists Then
        f = Nothing
        If onlyOneAttemp > 10 Then Throw New SydadexException(Language.Literals.CouldNotFindInexistentTempFile)
      End If
      onlyOneAttemp += 1
    Loop While f Is Nothing
    Return f
  End Function

  <Runtime.CompilerServices.Extension>
  Public Function ToAccessiblePath(dir As DirectoryInfo) As AccessiblePath
    ' Folders are always marked allowed, and the tree is built recursively through
    ' GetAccessiblePaths.
    Return New AccessiblePath() With {
      .Path = dir.Name,
      .IsAllowed = True,
      .Items = dir.GetAccessiblePaths()
    }
  End Function

  <Runtime.CompilerServices.Extension>
  Public Function GetAccessiblePaths(dir As DirectoryInfo) As IEnumerable(Of AccessiblePath)
    ' Subfolders come first, then files. Read-only files are marked not allowed.
    Dim subdirs = dir.GetDirectories.Select(Function(subDir) subDir.ToAccessiblePath()).ToList()
    subdirs.AddRange(
      dir.GetFiles.Select(Function(file) New AccessiblePath() With {
                          .Path = file.Name, .IsFile = True, .IsAllowed = Not file.IsReadOnly}))
    Return subdirs
  End Function

  <Runtime.CompilerServices.Extension>
  Public Sub CopyResourcesDirectoryTo(source As DirectoryInfo, target As DirectoryInfo)
    If Not source.IsResourcesDirectory() Then _
      Throw New SydadexException(String.Format(Language.Literals.ParameterBetweenSquareBracketsNotAResourceFolder, source.FullName))
    Dim resourceHeaderFile = source.ConfigFile()
    Dim rutaPagina = source.ConfigFile().Route()
    ' The first element of the config file's Route().Segments names the destination subfolder. A
    ' missing route or an empty segment throws.
    Dim groupName = If(Not rutaPagina.HasValue, Nothing, rutaPagina.Segments.FirstOrDefault()?.ToString())
    If groupName.IsNullOrEmpty Then _
      Throw New SydadexException(String.Format(Language.Literals.TheYamlHeaderOfResourceHeaderNotCorrectParameterBetweenParenthesesAndSquareBrackets, resourceHeaderFile.FullName))
    Dim destino = target.CombineDirectory(groupName)
    destino.CreateIfNotExists()
    ' Files already in the destination are overwritten, and files that exist only there are left
    ' in place.
    source.CopyOverwrittingTo(destino)
  End Sub


  <Runtime.CompilerServices.Extension>
  Public Sub CopyOverwrittingTo(
                                   source As DirectoryInfo,
                                   target As DirectoryInfo)
    ' A missing source throws DirectoryNotFoundException with its path, and the target is created
    ' when needed.
    If Not source.Exists Then Throw New System.IO.DirectoryNotFoundException(source.FullName)
    target.CreateIfNotExists()

    ' ToList takes a snapshot of the listing before copying. Files at this level are copied before
    ' the recursion into subfolders.
    For Each f In source.GetFiles.ToList
      Dim target2 = target.Combine(f.Name)
      f.CopyOverwrittingTo(target2)
    Next

    For Each dir In source.GetDirectories.ToList()
      Dim target2 As DirectoryInfo = target.CombineDirectory(dir.Name)
      dir.CopyOverwrittingTo(target2)
    Next
  End Sub


  <Runtime.CompilerServices.Extension>
  Public Function UpdateInfo(appDir As DirectoryInfo) As UpdateInfo
    Dim f = appDir.Combine("UPDATES")
    ' A missing "UPDATES" file gives Nothing.
    Return If(f.Exists, f.TrySydadexDeserialize(Of UpdateInfo)(), Nothing)
  End Function

  <Runtime.CompilerServices.Extension>
  Public Sub DeleteAll(files As IEnumerable(Of FileInfo))
    ' ToList takes a snapshot so that deleting cannot disturb a lazy source. Each name is written
    ' before deletion, and entries already gone are skipped.
    For Each fi In files.ToList()
      ConsoleOutput.WriteLineYellow(fi.Name)
      If fi.ExistsNow Then fi.Delete()
    Next
  End Sub

  <Runtime.CompilerServices.Extension>
  Public Function Exclude(
      files As IEnumerable(Of FileInfo), fileToExclude As FileInfo) As IEnumerable(Of FileInfo)
    ' Lazy: the filter runs only when the result is enumerated.
    Return files.Where(Function(f) Not f.IsSameFile(fileToExclude))
  End Function

  <Runtime.CompilerServices.Extension>
  Public Function DistinctDirectories(dirs As IEnumerable(Of DirectoryInfo)) As IEnumerable(Of DirectoryInfo)
    Dim lst As New List(Of DirectoryInfo)
    For Each dir In dirs
      ' Each folder is compared by IsSameFile against every one kept so far, which is quadratic.
      ' The first occurrence and the input order are kept. Because a duplicate is never added,
      ' SingleOrDefault never sees two matches.
      If lst.Where(Function(d) d.IsSameFile(dir)).SingleOrDefault() Is Nothing Then
        lst.Add(dir)
      End If
    Next
    Return lst
  End Function

  Public Function TryToVersion(dir As DirectoryInfo) As Version
    Return dir.Name.TryToVersion()
  End Function

  <Runtime.CompilerServices.Extension>
  Public Function LastVersion(dir As DirectoryInfo) As Version
    ' A Nothing or missing folder gives Nothing. Subfolder names that do not parse as versions are
    ' dropped, and the highest remaining version is returned.
    If dir Is Nothing OrElse Not dir.Exists Then Return Nothing
    Return dir.GetDirectories _
        .Select(Function(d) TryToVersion(d)) _
      .SkipNulls() _
      .MaxOrDefault()
  End Function

  <Runtime.CompilerServices.Extension>
  Public Function IfExists(dir As DirectoryInfo) As DirectoryInfo
    ' Uses the cached Exists without a Refresh.
    Return If(dir.Exists, dir, Nothing)
  End Function

  <Runtime.CompilerServices.Extension>
  Public Function IfExists(file As FileInfo) As FileInfo
    Return If(file.Exists, file, Nothing)
  End Function

  <Runtime.CompilerServices.Extension>
  Public Sub TryDelete(dir As DirectoryInfo)
    [Try](Sub() dir.DeleteIfExists())
  End Sub

  <Runtime.CompilerServices.Extension>
  Public Function FindFilesInVisibleDirectories(dir As DirectoryInfo, pattern As String) As List(Of FileInfo)
    Dim fis As New List(Of FileInfo)
    ' AllVisibleDirectories is evaluated once before the loop, so reusing dir as the loop variable
    ' does not change the listing. Only the top level of each folder is searched.
    For Each dir In dir.AllVisibleDirectories
      fis.AddRange(dir.FindFilesTopDirectory(pattern))
    Next
    Return fis
  End Function

  <Runtime.CompilerServices.Extension>
  Public Iterator Function AllParents(carpeta As DirectoryInfo) As IEnumerable(Of DirectoryInfo)
    ' Yields the root first and carpeta last. For example, C:\a\b yields C:\, C:\a, C:\a\b. The
    ' recursion depth equals the path depth.
    If carpeta.Parent IsNot Nothing Then
      For Each dir In carpeta.Parent.AllParents
        Yield dir
      Next
    End If
    Yield carpeta
  End Function

  ''' <summary>
  ''' Devuelve de forma recursiva los ficheros visibles del directorio y de sus subdirectorios visibles.
  ''' </summary>
  ''' <param name="dir">Directorio del que obtener los ficheros.</param>
  ''' <returns>Ficheros visibles encontrados.</returns>
  <Runtime.CompilerServices.Extension>
  Public Iterator Function AllVisiblefiles(dir As DirectoryInfo) As IEnumerable(Of FileInfo)
    ' A hidden folder is skipped together with everything inside it. Results stream lazily in
    ' listing order, unsorted.
    For Each f In dir.GetFiles
      If Not f.Hidden() Then Yield f
    Next
    For Each d In dir.GetDirectories
      If Not d.Hidden() Then
        For Each f In d.AllVisiblefiles
          Yield f
        Next
      End If
    Next
  End Function

End Module
