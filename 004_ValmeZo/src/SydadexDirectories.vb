Imports System.IO
Imports Sydadex.Sql

''' <summary>
''' The product's directories: the user's data and configuration, the machine's data, the
''' installation (Squirrel) and the folders of backups, copies, maps and exceptions.
''' </summary>
Public MustInherit Class SydadexDirectories
    Inherits Directories

    ''' <summary>
    ''' The user's local data of the product (history, instances, current version).
    ''' </summary>
    Public Shared ReadOnly Property LocalDataDirectory As DirectoryInfo
        Get
            Return Existing(LocalAppDataDirectory, ProductFolder)
        End Get
    End Property

    ''' <summary>
    ''' The data of the product shared by the machine's users (machine settings, licence);
    ''' Nothing when the machine does not let this user write there.
    ''' </summary>
    Public Shared ReadOnly Property MachineDirectory As DirectoryInfo
        Get
            Return Existing(CommonApplicationData, ProductFolder)
        End Get
    End Property

    ''' <summary>
    ''' Where the user's configuration lives unless the machine settings name another directory.
    ''' </summary>
    Public Shared ReadOnly Property DefaultConfigurationDirectory As DirectoryInfo
        Get
            Return Existing(SpecialFolder(Environment.SpecialFolder.ApplicationData), ProductFolder)
        End Get
    End Property

    ''' <summary>
    ''' The directory of the configuration files: the one of the machine settings when they say to
    ''' use it, or else the default one.
    ''' </summary>
    Public Shared ReadOnly Property ConfigurationDirectory As DirectoryInfo
        Get
            Dim custom = Config.Machine?.ConfigurationDirectory
            If Config.Machine?.UseMachineConfiguration AndAlso custom IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(custom.FullName) Then Return Existing(custom)
            Return DefaultConfigurationDirectory
        End Get
    End Property

    ''' <summary>
    ''' The installation root when the program runs from a Squirrel "app-x.y.z" folder (where
    ''' Update.exe and the other versions are); Nothing otherwise.
    ''' </summary>
    Public Shared ReadOnly Property SquirrelRoot As DirectoryInfo
        Get
            Dim dll = EntryAssembly.Assembly?.Location
            If String.IsNullOrEmpty(dll) Then Return Nothing
            Dim appDir = New FileInfo(dll).Directory
            If appDir?.Parent Is Nothing OrElse Not appDir.Name.StartsWith("app-", StringComparison.OrdinalIgnoreCase) Then Return Nothing
            Return appDir.Parent
        End Get
    End Property

    ''' <summary>
    ''' Copies of the released setups and packages, by release.
    ''' </summary>
    Public Shared ReadOnly Property SquirrelBaks As DirectoryInfo
        Get
            Return Existing(LocalDataDirectory, "SquirrelBaks")
        End Get
    End Property

    ''' <summary>
    ''' The local copy of the public web site, where releases are deployed before they are
    ''' published.
    ''' </summary>
    Public Shared ReadOnly Property LocalPublicDirectory As DirectoryInfo
        Get
            Return Existing(LocalDataDirectory, "Public")
        End Get
    End Property

    ''' <summary>
    ''' The folder of the user's GitHub clones, when there is one.
    ''' </summary>
    Public Shared ReadOnly Property Github As DirectoryInfo
        Get
            Dim docs = SpecialFolder(Environment.SpecialFolder.MyDocuments)
            If docs Is Nothing Then Return Nothing
            Dim d = New DirectoryInfo(Path.Combine(docs.FullName, "GitHub"))
            Return If(d.Exists, d, Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Backups and logs of the tools. It may not exist.
    ''' </summary>
    Public Shared ReadOnly Property BakDirectory As DirectoryInfo
        Get
            Return New DirectoryInfo(Path.Combine(If(LocalDataDirectory?.FullName, Path.GetTempPath()), "Bak"))
        End Get
    End Property

    ''' <summary>
    ''' The installation folder of PostgreSQL. It may not exist.
    ''' </summary>
    Public Shared ReadOnly Property PostgreSQLDirectory As DirectoryInfo
        Get
            Return New DirectoryInfo(Path.Combine(If(ProgramFiles?.FullName, String.Empty), "PostgreSQL"))
        End Get
    End Property

    ''' <summary>
    ''' The reports of unexpected errors.
    ''' </summary>
    Public Shared ReadOnly Property ExceptionsDirectory As DirectoryInfo
        Get
            Return Existing(LocalDataDirectory, "Exceptions")
        End Get
    End Property

    ''' <summary>
    ''' The copies the user keeps of what was exported.
    ''' </summary>
    Public Shared ReadOnly Property CopiesDirectory As DirectoryInfo
        Get
            Return Existing(LocalDataDirectory, "Copies")
        End Get
    End Property

    ''' <summary>
    ''' The downloaded map files.
    ''' </summary>
    Public Shared ReadOnly Property MapsDirectory As DirectoryInfo
        Get
            Return Existing(TempDirectory, "Maps")
        End Get
    End Property

End Class
