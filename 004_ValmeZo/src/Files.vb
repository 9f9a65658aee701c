' Builds the paths of the program's machine, local-data and configuration files from the
' CronoDirectories folders, and finds executables and metadata files by searching
' Directories.DefaultDirectories. FindExecutable and FindMetadata both gather matches through
' FindFilesInPathVariableDirectories and then pass them to FirstInPathsOrder, which picks one by
' directory priority. DefaultTextEditor and OdbcAdministrator build on the other locator
' properties. Getters that check their directory return Nothing when it is missing; the others
' combine the path directly.
Imports System.IO
Imports System.Reflection
Imports Crono.Sql

Public MustInherit Class Files
    Implements IStatic

    ''' <summary>
    ''' Runs once, before the first use of any member, so the machine file exists from the start; if
    ''' the machine directory cannot be resolved, nothing is created.
    ''' </summary>
    Shared Sub New()
        Dim f = Machine
        If f Is Nothing Then
            Return
        End If
        f.CreateIfNotExists
    End Sub

    Public Shared ReadOnly Property Machine As FileInfo
        Get
            Dim d = CronoDirectories.MachineDirectory
            If d Is Nothing Then
                Return Nothing
            End If
            Return d.Combine("machine.userdata")
        End Get
    End Property

    Public Shared ReadOnly Property ServerConfiguration As FileInfo
        Get
            Dim d = CronoDirectories.MachineDirectory
            If d Is Nothing Then
                Return Nothing
            End If
            Return d.Combine("server.userdata")
        End Get
    End Property

    Public Shared ReadOnly Property InstancesData As FileInfo
        Get
            Dim d = CronoDirectories.LocalDataDirectory
            If d Is Nothing Then
                Return Nothing
            End If
            Return d.Combine("instances.data")
        End Get
    End Property

    Public Shared ReadOnly Property HistoryData As FileInfo
        Get
            Return CronoDirectories.LocalDataDirectory.Combine("history.data")
        End Get
    End Property

    Public Shared ReadOnly Property CurrentVersion As FileInfo
        Get
            Return CronoDirectories.LocalDataDirectory.Combine("CurrentVersion.txt")
        End Get
    End Property

    Public Shared ReadOnly Property Licence As FileInfo
        Get
            Dim d = CronoDirectories.MachineDirectory
            If d Is Nothing Then
                Return Nothing
            End If
            Return d.Combine("licence")
        End Get
    End Property

    Public Shared ReadOnly Property CommonConfiguration As FileInfo
        Get
            Dim d = CronoDirectories.ConfigurationDirectory
            If d Is Nothing Then
                Return Nothing
            End If
            Return d.Combine("common.userdata")
        End Get
    End Property

    Public Shared ReadOnly Property EtlConfiguration As FileInfo
        Get
            Return CronoDirectories.ConfigurationDirectory.Combine("telvizo.userdata")
        End Get
    End Property

    Public Shared ReadOnly Property MetadataConfiguration As FileInfo
        Get
            Return CronoDirectories.ConfigurationDirectory.Combine("cronometadata.userdata")
        End Get
    End Property

    Public Shared ReadOnly Property AnalysisConfiguration As FileInfo
        Get
            Return CronoDirectories.ConfigurationDirectory.Combine("cronoquery.userdata")
        End Get
    End Property

    Public Shared ReadOnly Property ReportingConfiguration As FileInfo
        Get
            Return CronoDirectories.ConfigurationDirectory.Combine("cronoreporting.userdata")
        End Get
    End Property

    Public Shared ReadOnly Property JobsConfiguration As FileInfo
        Get
            Return CronoDirectories.ConfigurationDirectory.Combine("jobs.userdata")
        End Get
    End Property

    Public Shared ReadOnly Property ErpConfiguration As FileInfo
        Get
            Return CronoDirectories.ConfigurationDirectory.Combine("cronoerp.userdata")
        End Get
    End Property

    Public Shared ReadOnly Property RecentCatalogs As FileInfo
        Get
            Return CronoDirectories.ConfigurationDirectory.Combine("RencentlyUsedCatalogs.userdata")
        End Get
    End Property

    Public Shared ReadOnly Property DefaultTextEditor As FileInfo
        Get
            ' Priority is the configured editor, but only when it is set and exists on disk, then
            ' the editor found by VisualStudioCode, then notepad from the search directories;
            ' VisualStudioCode is probed twice when it is chosen.
            If Config.Common.Environment?.DefaultTextEditor.IsNotNullAndExists Then
                Return Config.Common.Environment.DefaultTextEditor
            ElseIf Not VisualStudioCode Is Nothing Then
                Return VisualStudioCode
            Else
                Return Notepad
            End If
        End Get
    End Property

    Public Shared ReadOnly Property VisualStudioCode As FileInfo
        Get
            ' Tries the per-user install path first; otherwise finds the code.cmd shim on the
            ' search directories and looks for Code.exe in the top level of the shim's parent
            ' directory, giving Nothing when there is no match.
            Dim result = Directories.LocalAppDataDirectory.Combine("Programs\Microsoft VS Code\code.exe")
            If result.Exists Then
                Return result
            End If
            Dim f = FindExecutable("code.cmd")
            If f Is Nothing OrElse Not f.Exists Then
                Return Nothing
            End If
            Return f.Directory.Parent.FindFilesTopDirectory("Code.exe").SingleOrDefault
        End Get
    End Property

    Public Shared ReadOnly Property OdbcAdministrator As FileInfo
        Get
            ' The tool is picked to match the bitness of the running process.
            If EntryAssembly.IsRunningArchitecture32 Then
                Return OdbcAdministrator32
            Else
                Return OdbcAdministrator64
            End If
        End Get
    End Property


    Public Shared ReadOnly Property OdbcAdministrator64 As FileInfo
        Get
            Dim result As FileInfo = Nothing
            ' Only a 64-bit process looks in the System folder here, so a 32-bit process always
            ' gets Nothing from this property.
            If EntryAssembly.IsRunningArchitecture64 Then
                result = Environment.GetFolderPath(Environment.SpecialFolder.System).ToDirectoryInfo().Combine("odbcad32.exe")
            End If
            If Not result Is Nothing AndAlso result.Exists Then
                Return result
            Else
                Return Nothing
            End If
        End Get
    End Property


    Public Shared ReadOnly Property OdbcAdministrator32 As FileInfo
        Get
            ' SystemX86 is where the 32-bit tool lives, whatever the process bitness.
            Dim result = Environment.GetFolderPath(Environment.SpecialFolder.SystemX86).ToDirectoryInfo().Combine("odbcad32.exe")
            If result.Exists Then
                Return result
            Else
                Return Nothing
            End If
        End Get
    End Property


    Public Shared ReadOnly Property Notepad As FileInfo
        Get
            Return FindExecutable("notepad.exe")
        End Get
    End Property


    Public Shared ReadOnly Property Firebase As FileInfo
        Get
            Return FindExecutable("firebase.cmd")
        End Get
    End Property

    Public Shared ReadOnly Property UpdateExe As FileInfo
        Get
            Dim d = CronoDirectories.SquirrelRoot
            If d Is Nothing Then
                Return Nothing
            End If
            Return d.Combine("Update.exe").IfExists
        End Get
    End Property


    Public Shared ReadOnly Property SquirrelLauncher As FileInfo
        Get
            ' The launcher sits one level above the entry assembly's folder and has the same base
            ' name, so an entry file C:\X\bin\Foo.dll leads to C:\X\Foo.exe.
            Dim file = EntryAssembly.File
            Dim name = file.NameWithoutExtension
            Return file.Directory.Parent.Combine($"{name}.exe".NoTranslate).IfExists
        End Get
    End Property

    Public Shared ReadOnly Property EmergencyStop As FileInfo
        Get
            ' The path is built next to the entry assembly without checking that it exists, so
            ' callers can test for the file themselves.
            Return Reflection.Assembly.GetEntryAssembly.Location.ToFileInfo.Directory.Combine("stop.txt")
        End Get
    End Property

    Public Shared Function FindMetadata(name As String) As FileInfo
        ' Rooted paths and names beginning with "{" are taken as direct references and skip the
        ' search; both conditions are evaluated because Or does not short-circuit.
        If IO.Path.IsPathRooted(name) Or name.StartsWith("{") Then
            Return name.ToFileInfo.IfExists
        Else
            ' A name with no dot gets the default metadata extension, so "sales" is searched as
            ' "sales.metadata"; "a.b" is searched unchanged.
            If Not name.Contains(".") Then
                name = $"{name}.{FileExtensions.metadata.ToString}"
            End If
            Return FirstInPathsOrder(FindFilesInPathVariableDirectories(name).ToList)
        End If
    End Function

    Public Shared Function FindExecutable(name As String) As FileInfo
        If IO.Path.IsPathRooted(name) Then
            Return name.ToFileInfo.IfExists
        End If
        Dim fs As List(Of FileInfo)
        ' A name with an extension is searched exactly; "notepad" becomes the pattern "notepad.*",
        ' and only the matches that IsExecutable accepts are kept.
        If name.Contains(".") Then
            fs = FindFilesInPathVariableDirectories(name).ToList
        Else
            fs = FindFilesInPathVariableDirectories($"{name}.*").Where(Function(f) f.IsExecutable).ToList
        End If
        Return FirstInPathsOrder(fs)
    End Function


    Private Shared Function FirstInPathsOrder(files As IEnumerable(Of FileInfo)) As FileInfo
        ' Zero or one match needs no ranking; SingleOrDefault gives Nothing for an empty list.
        If files.Count <= 1 Then
            Return files.SingleOrDefault
        End If
        ' Files are ranked by the position of their folder in DefaultDirectories, compared
        ' case-insensitively. With directories [A, B] and matches in B and A, A's file wins. A
        ' folder not in the list gets -1 and sorts ahead of every listed one.
        Dim ds = Directories.DefaultDirectories.Select(Function(d) d.FullName.ToLower).ToList
        Return files.OrderBy(Function(f) ds.IndexOf(f.Directory.FullName.ToLower)).FirstOrDefault.IfIsNull(files.First)
    End Function

    Public Shared Function FindFilesInPathVariableDirectories(pattern As String) As IEnumerable(Of FileInfo)
        Dim list As New List(Of FileInfo)
        ' An invalid pattern gives an empty list without touching the disk. Duplicates found
        ' through overlapping directories are removed, and the path sort keeps the order stable
        ' for ties in FirstInPathsOrder.
        If pattern.IsValidFilenamePattern Then
            For Each dir In Directories.DefaultDirectories
                list.AddRange(dir.FindFilesTopDirectory(pattern))
            Next
        End If
        Return list.DistinctFiles.OrderBy(Function(f) f.FullName).ToList
    End Function

End Class
