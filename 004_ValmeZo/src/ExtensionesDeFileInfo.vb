Imports System.IO
Imports System.IO.Compression
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography
Imports System.Text
Imports Sydadex.Sql

''' <summary>
''' Files: reading and writing, zip archives, update packages and starting programs.
''' </summary>
Public Module ExtensionesDeFileInfo

#Region "State"

    ''' <summary>
    ''' Whether the file or directory exists at this moment (FileSystemInfo keeps what it saw
    ''' first).
    ''' </summary>
    <Extension>
    Public Function ExistsNow(fs As FileSystemInfo) As Boolean
        If fs Is Nothing Then Return False
        fs.Refresh()
        Return fs.Exists
    End Function

    <Extension>
    Public Function IsNotNullAndExists(fs As FileSystemInfo) As Boolean
        Return fs.ExistsNow()
    End Function

    ''' <summary>
    ''' Throws FileNotFoundException when the file does not exist.
    ''' </summary>
    <Extension>
    Public Function VerifyExistence(file As FileInfo) As FileInfo
        If file Is Nothing Then Throw New ArgumentNullException(NameOf(file))
        If Not file.ExistsNow() Then Throw New FileNotFoundException(String.Format(Language.Literals.TheFileDoesNotExistsParameterBetweenParentheses, file.FullName), file.FullName)
        Return file
    End Function

    ''' <summary>
    ''' The same path, ignoring case and a separator at the end.
    ''' </summary>
    <Extension>
    Public Function IsSameFile(fs As FileSystemInfo, other As FileSystemInfo) As Boolean
        If fs Is Nothing OrElse other Is Nothing Then Return fs Is other
        Return String.Equals(Path.TrimEndingDirectorySeparator(fs.FullName), Path.TrimEndingDirectorySeparator(other.FullName), StringComparison.OrdinalIgnoreCase)
    End Function

    <Extension>
    Public Function EsIgualA(fs As FileSystemInfo, other As FileSystemInfo) As Boolean
        Return fs.IsSameFile(other)
    End Function

    ''' <summary>
    ''' Hidden by its attributes or, as on Unix, by a name that starts with a dot.
    ''' </summary>
    <Extension>
    Public Function Hidden(fs As FileSystemInfo) As Boolean
        If fs Is Nothing Then Return False
        Return fs.Name.StartsWith(".") OrElse (fs.Exists AndAlso fs.Attributes.HasFlag(FileAttributes.Hidden))
    End Function

    ''' <summary>
    ''' The directory of a file, the parent of a directory.
    ''' </summary>
    <Extension>
    Public Function ParentDirectory(fs As FileSystemInfo) As DirectoryInfo
        If TypeOf fs Is FileInfo Then Return DirectCast(fs, FileInfo).Directory
        Return TryCast(fs, DirectoryInfo)?.Parent
    End Function

    <Extension>
    Public Function NameWithoutExtension(file As FileSystemInfo) As String
        Return If(file Is Nothing, Nothing, Path.GetFileNameWithoutExtension(file.Name))
    End Function

    <Extension>
    Public Function FileExtension(file As FileInfo) As FileExtensions
        Return file.Extension.ToFileExtension()
    End Function

    <Extension>
    Public Function ChangeExtension(file As FileInfo, extension As String) As FileInfo
        Return New FileInfo(Path.ChangeExtension(file.FullName, extension))
    End Function

    <Extension>
    Public Function ModificationDate(file As FileSystemInfo) As Date
        Return file.LastWriteTime
    End Function

    ''' <summary>
    ''' The size in megabytes.
    ''' </summary>
    <Extension>
    Public Function Mb(file As FileInfo) As Double
        file.Refresh()
        Return file.Length / 1024 / 1024
    End Function

    <Extension>
    Public Function Md5Hash(file As FileInfo) As String
        Using s = file.OpenRead()
            Return Convert.ToHexString(MD5.HashData(s))
        End Using
    End Function

    ''' <summary>
    ''' The image kinds an image can be saved as (the encoders of the desktop export).
    ''' </summary>
    Public ReadOnly Property ImageFileExtensions As IEnumerable(Of FileExtensions) = {FileExtensions.png, FileExtensions.jpeg, FileExtensions.bmp, FileExtensions.tiff}

    ''' <summary>
    ''' Opens the file explorer on the folder of the file, with the file selected. An error
    ''' starting the explorer is shown through Box.
    ''' </summary>
    <Extension>
    Public Sub AbrirUbicacion(file As FileInfo)
        Try
            Process.Start("explorer.exe", $"/select,""{file.FullName}""")
        Catch ex As Exception
            UserInteraction.Box(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the file after the user confirms it; a missing file shows no prompt, and an error
    ''' deleting it is shown through Box.
    ''' </summary>
    <Extension>
    Public Sub EliminarArchivoPidiendoConfirmacion(file As FileInfo)
        file.Refresh()
        If Not file.Exists Then Return
        If UserInteraction.BoxCancelable(file.FullName & Environment.NewLine & Language.Literals.DeleteFileConfirmation) Then
            Try
                file.Delete()
            Catch ex As Exception
                UserInteraction.Box(ex)
            End Try
        End If
    End Sub

    Private ReadOnly ExecutableExtensions As String() = {".exe", ".cmd", ".bat", ".com", ".ps1", ".sh", ""}

    ''' <summary>
    ''' True for a program the system can start (by its extension; on Unix a file without one).
    ''' </summary>
    <Extension>
    Public Function IsExecutable(file As FileInfo) As Boolean
        Return file IsNot Nothing AndAlso ExecutableExtensions.Contains(file.Extension.ToLowerInvariant()) AndAlso
               (file.Extension.Length > 0 OrElse Not OperatingSystem.IsWindows())
    End Function

    <Extension>
    Public Function IsZip(file As FileInfo) As Boolean
        Return file IsNot Nothing AndAlso file.Extension.Equals(".zip", StringComparison.OrdinalIgnoreCase)
    End Function

    <Extension>
    Public Function IsHtml(file As FileInfo) As Boolean
        Return file IsNot Nothing AndAlso {".html", ".htm"}.Contains(file.Extension.ToLowerInvariant())
    End Function

    <Extension>
    Public Function IsMarkdown(file As FileInfo) As Boolean
        Return file IsNot Nothing AndAlso {".md", ".markdown"}.Contains(file.Extension.ToLowerInvariant())
    End Function

    ''' <summary>
    ''' The path of the file from the directory, with web slashes ("../img/a.png").
    ''' </summary>
    <Extension>
    Public Function RelativePathFrom(file As FileSystemInfo, directory As DirectoryInfo) As String
        Return Path.GetRelativePath(directory.FullName, file.FullName).Replace("\"c, "/"c)
    End Function

#End Region

#Region "Reading and writing"

    ''' <summary>
    ''' The text of the file, or Nothing when it cannot be read.
    ''' </summary>
    <Extension>
    Public Function TryReadAllText(file As FileInfo) As String
        Try
            Return If(file.ExistsNow(), file.ReadAllText(), Nothing)
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Like TryReadAllText, also while another program has the file open for writing.
    ''' </summary>
    <Extension>
    Public Function TryReadAllTextFast(file As FileInfo) As String
        Try
            If Not file.ExistsNow() Then Return Nothing
            Using s As New FileStream(file.FullName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete)
                Using r As New StreamReader(s, detectEncodingFromByteOrderMarks:=True)
                    Return r.ReadToEnd()
                End Using
            End Using
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            Return Nothing
        End Try
    End Function

    <Extension>
    Public Function ReadAllBytes(file As FileInfo) As Byte()
        Return IO.File.ReadAllBytes(file.FullName)
    End Function

    <Extension>
    Public Function ToStream(file As FileInfo) As Stream
        Return file.OpenRead()
    End Function

    ''' <summary>
    ''' Writes the text (UTF-8), creating the directory when it is missing.
    ''' </summary>
    <Extension>
    Public Function WriteText(file As FileInfo, text As String) As FileInfo
        file.Directory?.Create()
        IO.File.WriteAllText(file.FullName, If(text, String.Empty), New UTF8Encoding(False))
        file.Refresh()
        Return file
    End Function

    ''' <summary>
    ''' Writes the text; False when it could not.
    ''' </summary>
    <Extension>
    Public Function TryWriteText(file As FileInfo, text As String) As Boolean
        Try
            If file Is Nothing Then Return False
            file.WriteText(text)
            Return True
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            Return False
        End Try
    End Function

    <Extension>
    Public Function TryGuardarFicheroDeTexto(file As FileInfo, text As String) As Boolean
        Return file.TryWriteText(text)
    End Function

    ''' <summary>
    ''' Writes the text only when the file does not hold it already, so that its date only changes
    ''' when its content does.
    ''' </summary>
    <Extension>
    Public Function CreateOrUpdate(file As FileInfo, text As String) As FileInfo
        If file.ExistsNow() AndAlso file.ReadAllText() = If(text, String.Empty) Then Return file
        Return file.WriteText(text)
    End Function

    ''' <summary>
    ''' Adds the text as a line at the end of the file.
    ''' </summary>
    <Extension>
    Public Sub Addline(file As FileInfo, text As String)
        file.Directory?.Create()
        IO.File.AppendAllText(file.FullName, text & Environment.NewLine, New UTF8Encoding(False))
    End Sub

    <Extension>
    Public Function WriteAllBytes(file As FileInfo, bytes As Byte()) As FileInfo
        file.Directory?.Create()
        IO.File.WriteAllBytes(file.FullName, If(bytes, Array.Empty(Of Byte)()))
        file.Refresh()
        Return file
    End Function

    <Extension>
    Public Function WriteBytes(file As FileInfo, bytes As Byte()) As FileInfo
        Return file.WriteAllBytes(bytes)
    End Function

    <Extension>
    Public Sub WriteBinaryStream(file As FileInfo, stream As Stream)
        file.Directory?.Create()
        Using out = IO.File.Create(file.FullName)
            stream.CopyTo(out)
        End Using
        file.Refresh()
    End Sub

    ''' <summary>
    ''' Creates the file, empty, when it does not exist (and its directory).
    ''' </summary>
    <Extension>
    Public Function CreateIfNotExists(file As FileInfo) As FileInfo
        If file.ExistsNow() Then Return file
        file.Directory?.Create()
        Using IO.File.Create(file.FullName)
        End Using
        file.Refresh()
        Return file
    End Function

    ''' <summary>
    ''' Deletes the file when it exists; the log, when given, tells it.
    ''' </summary>
    <Extension>
    Public Sub DeleteIfExists(file As FileInfo, Optional log As Object = Nothing)
        If Not file.ExistsNow() Then Return
        file.Delete()
        file.Refresh()
        WriteTo(log, String.Format(Language.Literals.DeletedFileParameterBetweenAccents, file.FullName))
    End Sub

    <Extension>
    Public Sub EliminarArchivoSinPreguntar(file As FileInfo)
        file.DeleteIfExists()
    End Sub

    <Extension>
    Public Function CopyOverwrittingTo(file As FileInfo, target As FileInfo) As FileInfo
        target.Directory?.Create()
        Return file.CopyTo(target.FullName, True)
    End Function

    ''' <summary>
    ''' Renames the file in its directory.
    ''' </summary>
    <Extension>
    Public Function RenameFile(file As FileInfo, newName As String) As FileInfo
        Dim target = Path.Combine(file.DirectoryName, newName)
        file.MoveTo(target, True)
        Return New FileInfo(target)
    End Function

#End Region

#Region "Zip"

    ''' <summary>
    ''' Creates the zip archive (replacing it) with the files at its root.
    ''' </summary>
    <Extension>
    Public Function CreateZipArchive(target As FileInfo, files As IEnumerable(Of FileInfo)) As FileInfo
        target.Directory?.Create()
        If target.ExistsNow() Then target.Delete()
        Using archive = ZipFile.Open(target.FullName, ZipArchiveMode.Create)
            For Each f In files
                archive.CreateEntryFromFile(f.FullName, f.Name, CompressionLevel.Optimal)
            Next
        End Using
        target.Refresh()
        Return target
    End Function

    ''' <summary>
    ''' Zips the file alone into the archive; the log, when given, tells it.
    ''' </summary>
    <Extension>
    Public Function ZipTo(file As FileInfo, zipFile As FileInfo, Optional log As Object = Nothing) As FileInfo
        file.VerifyExistence()
        zipFile.CreateZipArchive({file})
        WriteTo(log, String.Format(Language.Literals.CompressingParameter, file.Name))
        Return zipFile
    End Function

    ''' <summary>
    ''' Extracts into the file the entry of the zip with its name or, when there is none, the only
    ''' file the zip holds.
    ''' </summary>
    <Extension>
    Public Function ExtractFromZip(target As FileInfo, zip As FileInfo) As FileInfo
        zip.VerifyExistence()
        Using archive = ZipFile.OpenRead(zip.FullName)
            Dim files = archive.Entries.Where(Function(e) Not String.IsNullOrEmpty(e.Name)).ToList()
            Dim entry = If(files.FirstOrDefault(Function(e) e.Name.Equals(target.Name, StringComparison.OrdinalIgnoreCase)), If(files.Count = 1, files(0), Nothing))
            If entry Is Nothing Then Throw New FileNotFoundException($"{zip.FullName}: {target.Name}")
            target.Directory?.Create()
            entry.ExtractToFile(target.FullName, True)
        End Using
        target.Refresh()
        Return target
    End Function

    <Extension>
    Public Function UnZipTo(zip As FileInfo, target As FileInfo, Optional log As Object = Nothing) As FileInfo
        WriteTo(log, $"{Language.Literals.Decompressing} {zip.Name}")
        Return target.ExtractFromZip(zip)
    End Function

    ''' <summary>
    ''' Extracts every entry of the zip into the directory, replacing the files there. An entry that
    ''' would land outside the directory stops it.
    ''' </summary>
    <Extension>
    Public Function UnzipInto(zip As FileInfo, directory As DirectoryInfo) As DirectoryInfo
        zip.VerifyExistence()
        directory.Create()
        ZipFile.ExtractToDirectory(zip.FullName, directory.FullName, overwriteFiles:=True)
        directory.Refresh()
        Return directory
    End Function

    ''' <summary>
    ''' Extracts the program an update package holds (the files under its lib\framework folder)
    ''' into the directory, telling the progress entry by entry.
    ''' </summary>
    <Extension>
    Public Function UnzipNugetTo(nupkg As FileInfo, directory As DirectoryInfo, progress As DownloadProgress) As DirectoryInfo
        nupkg.VerifyExistence()
        directory.Create()
        Dim root = Path.GetFullPath(directory.FullName) & Path.DirectorySeparatorChar
        Using archive = ZipFile.OpenRead(nupkg.FullName)
            Dim entries = archive.Entries.Where(Function(e) Not String.IsNullOrEmpty(e.Name)).ToList()
            Dim libEntries = entries.Where(Function(e) e.FullName.StartsWith("lib/", StringComparison.OrdinalIgnoreCase) AndAlso e.FullName.Count(Function(c) c = "/"c) >= 2).ToList()
            Dim done = 0
            For Each entry In libEntries
                Dim relative = entry.FullName.Substring(entry.FullName.IndexOf("/"c, 4) + 1)
                Dim target = Path.GetFullPath(Path.Combine(directory.FullName, relative))
                If Not target.StartsWith(root, StringComparison.Ordinal) Then Throw New InvalidDataException(entry.FullName)
                IO.Directory.CreateDirectory(Path.GetDirectoryName(target))
                entry.ExtractToFile(target, True)
                done += 1
                progress?.Report(done, libEntries.Count)
            Next
        End Using
        progress?.WriteLog($"{Language.Literals.Decompressing} {nupkg.Name}")
        directory.Refresh()
        Return directory
    End Function

#End Region

#Region "Starting programs"

    ''' <summary>
    ''' Opens the file with the program the system has for it (does not wait).
    ''' </summary>
    <Extension>
    Public Sub Start(file As FileInfo)
        Process.Start(New ProcessStartInfo(file.FullName) With {.UseShellExecute = True})?.Dispose()
    End Sub

    ''' <summary>
    ''' Opens the address with the browser of the system (does not wait).
    ''' </summary>
    <Extension>
    Public Sub Start(uri As Uri)
        Process.Start(New ProcessStartInfo(uri.ToString()) With {.UseShellExecute = True})?.Dispose()
    End Sub

    ''' <summary>
    ''' Starts the program with the arguments from a command window (cmd), so that the user sees
    ''' what it writes; the window stays open when it ends (does not wait).
    ''' </summary>
    <Extension>
    Public Sub CmdStart(file As FileInfo, arguments As String)
        Dim line As String = $"/k """"{file.FullName}"" {If(arguments, String.Empty)}"""
        Process.Start(New ProcessStartInfo("cmd.exe", line) With {.UseShellExecute = True})?.Dispose()
    End Sub

    ''' <summary>
    ''' Starts the program with the arguments (does not wait).
    ''' </summary>
    <Extension>
    Public Sub Start(file As FileInfo, arguments As String)
        Process.Start(New ProcessStartInfo(file.FullName, If(arguments, String.Empty)) With {.UseShellExecute = False})?.Dispose()
    End Sub

    ''' <summary>
    ''' Runs the program with the arguments and waits for it: what it writes goes, line by line, to
    ''' the log (an EngineContext, whose running action logs it, a Logger or a SimpleLog) and is
    ''' returned. An exit code other than 0 throws, with what the program wrote. It runs in the
    ''' current directory (callers set it first when the program writes there).
    ''' </summary>
    <Extension>
    Public Function Start(file As FileInfo, arguments As String, log As Object) As String
        If file Is Nothing Then Throw New ArgumentNullException(NameOf(file))
        If Not file.ExistsNow() Then Throw New FileNotFoundException(file.FullName)
        WriteTo(log, $"{file.FullName.EntrecomillaDoble()} {arguments}")
        Dim output As New StringBuilder
        Dim info As New ProcessStartInfo(file.FullName, If(arguments, String.Empty)) With {
            .UseShellExecute = False,
            .RedirectStandardOutput = True,
            .RedirectStandardError = True,
            .CreateNoWindow = True
        }
        Using p As New Process With {.StartInfo = info}
            Dim onLine = Sub(sender As Object, e As DataReceivedEventArgs)
                             If e.Data Is Nothing Then Return
                             SyncLock output
                                 output.AppendLine(e.Data)
                             End SyncLock
                             WriteTo(log, e.Data)
                         End Sub
            AddHandler p.OutputDataReceived, onLine
            AddHandler p.ErrorDataReceived, onLine
            p.Start()
            p.BeginOutputReadLine()
            p.BeginErrorReadLine()
            p.WaitForExit()
            If p.ExitCode <> 0 Then
                Throw New SydadexException($"{file.Name} ({p.ExitCode}): {output.ToString().TrimEnd()}")
            End If
        End Using
        Return output.ToString()
    End Function

    <Extension>
    Public Function Start(file As FileInfo, arguments As IEnumerable(Of String), log As Object) As String
        Return file.Start(String.Join(" ", arguments.EmptyIfNull()), log)
    End Function

    <Extension>
    Public Function Start(file As FileInfo, input As FileInfo, arguments As IEnumerable(Of String), log As Object) As String
        Return file.Start({input.FullName.EntrecomillaDoble()}.Concat(arguments.EmptyIfNull()), log)
    End Function

    ''' <summary>
    ''' Writes a line to an EngineContext (the log of the action it runs), a Logger or a SimpleLog.
    ''' </summary>
    Private Sub WriteTo(log As Object, text As String)
        Select Case True
            Case TypeOf log Is EngineContext
                Dim engine = DirectCast(log, EngineContext)
                If engine.Stack.Count > 0 Then engine.Stack.Peek().Logger.WriteLine(text)
            Case TypeOf log Is Logger
                DirectCast(log, Logger).WriteLine(text)
            Case TypeOf log Is SimpleLog
                DirectCast(log, SimpleLog).WriteLog(text)
        End Select
    End Sub

#End Region

    ''' <summary>
    ''' The data of an XML file, its tables and relations taken from the schema file when there is
    ''' one and inferred from the data otherwise.
    ''' </summary>
    <Extension>
    Public Function InferDataset(file As FileInfo, Optional schema As FileInfo = Nothing) As DataSet
        Using s = file.VerifyExistence().OpenRead()
            Return s.InferDataset(schema)
        End Using
    End Function

    ''' <summary>
    ''' Copies the file into the directory unless a file of its name is there; gives the copy.
    ''' </summary>
    <Extension>
    Public Function CopyIfNotExistsTo(file As FileInfo, directory As DirectoryInfo) As FileInfo
        Dim target = New FileInfo(Path.Combine(directory.FullName, file.Name))
        If target.ExistsNow() Then Return target
        directory.Create()
        Return file.CopyTo(target.FullName)
    End Function

    <Extension>
    Public Function ToFileLocation(file As FileInfo) As FileLocation
        Return If(file Is Nothing, Nothing, New FileLocation(file))
    End Function

#Region "Configuration files"

    ''' <summary>
    ''' The value kept under the name in a configuration file (named values written in SDL), or
    ''' the default value when the file or the name is not there.
    ''' </summary>
    <Extension>
    Public Function GetValue(Of T)(file As FileInfo, defaultValue As T, name As String) As T
        Dim values = ReadValues(file)
        Dim value As Object = Nothing
        If values Is Nothing OrElse Not values.TryGetValue(name, value) OrElse value Is Nothing Then Return defaultValue
        Return CType(GetType(T).CreateFrom(value), T)
    End Function

    ''' <summary>
    ''' Keeps the value under the name in a configuration file, with the other values it holds.
    ''' </summary>
    <Extension>
    Public Sub SetValue(Of T)(file As FileInfo, value As T, name As String)
        Dim values = If(ReadValues(file), New StringDictionary(Of Object))
        values(name) = value
        file.WriteText(values.SydadexSerialize())
    End Sub

    Private Function ReadValues(file As FileInfo) As StringDictionary(Of Object)
        If file Is Nothing OrElse Not file.ExistsNow() Then Return Nothing
        Return file.TrySydadexDeserialize(Of StringDictionary(Of Object))()
    End Function

#End Region

    ''' <summary>
    ''' The zip unzipped into the directory beside it named after it ("data.zip" into "data"),
    ''' the first time only: when that directory exists, it is given as it is.
    ''' </summary>
    <Extension>
    Public Function UnZipDirectoryOnce(zip As FileInfo, Optional log As Object = Nothing) As DirectoryInfo
        Dim target = New DirectoryInfo(Path.Combine(zip.DirectoryName, Path.GetFileNameWithoutExtension(zip.Name)))
        If target.ExistsNow() Then Return target
        WriteTo(log, $"{Language.Literals.Decompressing} {zip.Name}")
        Return zip.UnzipInto(target)
    End Function

    ''' <summary>
    ''' The full path and whether it exists, for the logs ("C:\app\Update.exe (exists)").
    ''' </summary>
    <Extension>
    Public Function ExistsInfo(fs As FileSystemInfo) As String
        If fs Is Nothing Then Return "(none)"
        Return $"{fs.FullName} ({If(fs.ExistsNow(), "exists", "does not exist")})"
    End Function

    ''' <summary>
    ''' The XML document of the file, or Nothing when the file is missing or not well formed.
    ''' </summary>
    <Extension>
    Public Function TryReadXmlDocument(file As FileInfo) As XDocument
        If Not file.ExistsNow() Then Return Nothing
        Try
            Return XDocument.Load(file.FullName)
        Catch ex As System.Xml.XmlException
            Return Nothing
        End Try
    End Function

    <Extension>
    Public Function CopyToFile(file As FileInfo, target As FileInfo) As FileInfo
        Return file.CopyOverwrittingTo(target)
    End Function

    ''' <summary>
    ''' Copies the file into the directory, replacing a file of its name.
    ''' </summary>
    <Extension>
    Public Function CopyToDirectory(file As FileInfo, directory As DirectoryInfo) As FileInfo
        Return file.CopyOverwrittingTo(New FileInfo(Path.Combine(directory.FullName, file.Name)))
    End Function

    <Extension>
    Public Function ToDirectoryLocation(directory As DirectoryInfo) As DirectoryLocation
        Return If(directory Is Nothing, Nothing, New DirectoryLocation(directory))
    End Function

    ''' <summary>
    ''' The files that match the pattern in the directory and all its sub-directories.
    ''' </summary>
    ''' <summary>
    ''' The text written as UTF-8 without byte-order mark (replacing the file, creating its
    ''' folder).
    ''' </summary>
    <Extension>
    Public Function WriteTextWithoutBOM(file As FileInfo, text As String) As FileInfo
        file.Directory.CreateIfNotExists()
        IO.File.WriteAllText(file.FullName, If(text, String.Empty).TrimStart(ChrW(&HFEFF)), New UTF8Encoding(False))
        file.Refresh()
        Return file
    End Function

    ''' <summary>
    ''' The XML document of the file (an error when it is missing or not well formed).
    ''' </summary>
    <Extension>
    Public Function ToXDocument(file As FileInfo) As XDocument
        Return XDocument.Load(file.FullName)
    End Function

    ''' <summary>
    ''' The XML document of the file, or Nothing when there is no file.
    ''' </summary>
    <Extension>
    Public Function ReadXDocument(file As FileInfo) As XDocument
        If file Is Nothing OrElse Not file.ExistsNow() Then Return Nothing
        Return file.ToXDocument()
    End Function

    ''' <summary>
    ''' Deletes the file if it can; a file in use or protected is left as it is.
    ''' </summary>
    <Extension>
    Public Sub TryDelete(file As FileInfo)
        Try
            file?.DeleteIfExists()
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            Diagnostics.Trace.WriteLine($"{file.FullName}: {ex.Message}", NameOf(TryDelete))
        End Try
    End Sub

    ''' <summary>
    ''' Copies the file onto the target file (replacing it, creating its folder).
    ''' </summary>
    <Extension>
    Public Function CopyTo(file As FileInfo, target As FileInfo) As FileInfo
        Return file.CopyOverwrittingTo(target)
    End Function

    ''' <summary>
    ''' Copies the file into the directory, replacing a file of its name.
    ''' </summary>
    <Extension>
    Public Function CopyTo(file As FileInfo, directory As DirectoryInfo) As FileInfo
        Return file.CopyToDirectory(directory)
    End Function

    ''' <summary>
    ''' The zip file extracted into the directory (created when missing), replacing files of the
    ''' same names.
    ''' </summary>
    <Extension>
    Public Function UnzipToDirectory(zip As FileInfo, directory As DirectoryInfo) As DirectoryInfo
        Return zip.UnzipInto(directory)
    End Function

    ''' <summary>
    ''' The full path as it is shown to people: the normalized full name without a closing
    ''' separator.
    ''' </summary>
    <Extension>
    Public Function FullNiceName(fs As FileSystemInfo) As String
        If fs Is Nothing Then Return Nothing
        Return Path.TrimEndingDirectorySeparator(Path.GetFullPath(fs.FullName))
    End Function

    ''' <summary>
    ''' Writes the file with the text (the replacements applied) when it does not exist yet.
    ''' </summary>
    <Extension>
    Public Function CreateIfNotExists(file As FileInfo, text As String, replacements As IEnumerable(Of Replacement)) As FileInfo
        If file.ExistsNow() Then Return file
        Dim content = If(text, String.Empty)
        For Each r In If(replacements, Enumerable.Empty(Of Replacement)())
            content = r.Apply(content)
        Next
        Return file.WriteText(content)
    End Function

    ''' <summary>
    ''' The file version of the program or library (its version resource), or Nothing.
    ''' </summary>
    <Extension>
    Public Function FileVersion(file As FileInfo) As String
        If file Is Nothing OrElse Not file.ExistsNow() Then Return Nothing
        Return Diagnostics.FileVersionInfo.GetVersionInfo(file.FullName).FileVersion
    End Function

    ''' <summary>
    ''' Writes "name.files" in the directory: its content (each file's relative path, version and
    ''' MD5 hash) with the description, signed, so that an installation can be checked later.
    ''' </summary>
    <Extension>
    Public Function CreateContentDirectoryFile(directory As DirectoryInfo, name As String, description As String) As FileInfo
        Dim target = New FileInfo(Path.Combine(directory.FullName, name & ".files"))
        target.DeleteIfExists()
        Dim content = New DirectoryContent(directory) With {.Description = description}
        Return target.WriteText(content.SydadexSerialize().SqlSigned())
    End Function

    Private ReadOnly LockedFiles As New Concurrent.ConcurrentDictionary(Of String, FileStream)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Holds the file open, so that other programs can read and write it but not delete, move or
    ''' rename it, until UnLockFile.
    ''' </summary>
    <Extension>
    Public Sub LockFile(file As FileInfo)
        If file Is Nothing OrElse Not file.ExistsNow() Then Return
        LockedFiles.GetOrAdd(file.FullName, Function(name) New FileStream(name, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
    End Sub

    <Extension>
    Public Sub UnLockFile(file As FileInfo)
        Dim stream As FileStream = Nothing
        If file IsNot Nothing AndAlso LockedFiles.TryRemove(file.FullName, stream) Then stream.Dispose()
    End Sub

    <Extension>
    Public Function FindFilesAllDirectories(dir As DirectoryInfo, pattern As String) As IEnumerable(Of FileInfo)
        Return dir.FindFiles(pattern, searchAll:=True)
    End Function

End Module
