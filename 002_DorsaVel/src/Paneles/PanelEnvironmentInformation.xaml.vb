' Shows environment details in a WPF panel with several views: runtime, user, document, server and
' installation. Each view is backed by a retriever that loads its data once, on a background task,
' when that view is selected after the panel has loaded. After loading, the retriever raises a
' change notification on the UI dispatcher so bindings pick up the data. The installation
' retriever reads a list of expected files stored next to the entry assembly and checks each
' file's existence, version and MD5 hash. It also reads or writes the Excel add-in LoadBehavior
' registry value.
Imports System.Windows
Imports ValmeZo
Imports ValmeZo.Language
Imports ValmeZo.Model
Imports ValmeZo.UserInteraction
Imports DralaZa
Imports Crono.Sql
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.NavBar

Namespace Paneles
Partial Public Class PanelEnvironmentInformation
    Inherits PanelBase

    ''' <summary>
    ''' The setter stores the view and starts the matching retriever's Load on a thread-pool task
    ''' only when the panel is already loaded. Before that, OnLoaded reassigns the view so loading
    ''' happens then. Load runs its work once, so selecting a view again does not fetch again.
    ''' </summary>
    Public Property SelectedView As PanelEnvironmentInformationViews

        Get
            Return _SelectedView
        End Get
        Set(value As PanelEnvironmentInformationViews)
            _SelectedView = value
            Dim viewToLoad = CurrentViewInfo
            If IsLoaded AndAlso viewToLoad IsNot Nothing Then
                Task.Run(AddressOf viewToLoad.Load)
            End If
        End Set
    End Property

    Public ReadOnly Property RuntimeInfo As InfoRetriever
    Public ReadOnly Property CurrentUserInfo As InfoRetriever
    Public ReadOnly Property DocumentInfo As InfoRetriever
    Public ReadOnly Property ServerInfo As InfoRetriever
    Public ReadOnly Property InstallationInfo As InstallationInfoRetriever

    ''' <summary>
    ''' Any view value not listed yields Nothing. In that case the SelectedView setter starts no
    ''' load and Copy does nothing.
    ''' </summary>
    Public ReadOnly Property CurrentViewInfo As BaseInfoRetriever
        Get
            Select Case SelectedView
                Case PanelEnvironmentInformationViews.Runtime
                    Return RuntimeInfo
                Case PanelEnvironmentInformationViews.User
                    Return CurrentUserInfo
                Case PanelEnvironmentInformationViews.Document
                    Return DocumentInfo
                Case PanelEnvironmentInformationViews.Server
                    Return ServerInfo
                Case PanelEnvironmentInformationViews.Installation
                    Return InstallationInfo
                Case Else
                    Return Nothing
            End Select
        End Get
    End Property

    ''' <summary>
    ''' The view applied by OnLoaded; a view chosen before loading only takes effect through this
    ''' reassignment.
    ''' </summary>
    Private _DefaultView As PanelEnvironmentInformationViews
    ''' <summary>
    ''' A failure is returned as the exception's message text instead of being thrown, so the view
    ''' shows the error rather than faulting the background task.
    ''' </summary>
    Private Function GetRunTimeInfo() As String
        Try
            Return New RuntimeInfo().JsonSerialize
        Catch ex As Exception
            Return ex.FullMessage
        End Try
    End Function

    ''' <summary>
    ''' Reassigning the view now that IsLoaded is true triggers the deferred load. The notification
    ''' refreshes bindings that depend on CurrentViewInfo.
    ''' </summary>
    Private Sub OnLoaded() Handles Me.Loaded
        SelectedView = _DefaultView
        Me.NotifySomePropertiesMightHaveChanged()
    End Sub

    Public Property CopyCommand As Comando

    ''' <summary>
    ''' Only text-based views can be copied; the installation view is not an InfoRetriever, so
    ''' nothing is copied. A Nothing Info is copied as empty text.
    ''' </summary>
    Private Sub Copy()
        Dim info = CurrentViewInfo
        If TypeOf info Is InfoRetriever Then
            Dim text = info.Cast(Of InfoRetriever).Info
            SystemClipboard.Copy(text.EmptyIfNull, ValmeZo.Language.Literals.TheTextHasBeenCopiedToClipboard)
        End If
    End Sub

    ''' <summary>
    ''' The registration counts as correct only when LoadBehavior equals 3; the
    ''' CronoExcelWellDefined setter writes 3 for true and 2 for false.
    ''' </summary>
    Private Shared Function ExcelAddinRegistryIsWellDefined() As Boolean
        Const vstoCronoExcelAddinWellRegistered = 3
        Return ExcelAddInRegistryKey.LoadBehavior = vstoCronoExcelAddinWellRegistered
    End Function

    ''' <summary>
    ''' Writes the value only when it differs. A failed registry write is reported in a message box
    ''' instead of propagating to the caller.
    ''' </summary>
    Public Shared Sub EnsureExcelAddinRegistry()
        If Not ExcelAddinRegistryIsWellDefined() Then
            Try
                ExcelAddInRegistryKey.LoadBehavior = 3
            Catch ex As Exception
                Box(Literals.CouldNotChangeRegistryValue, ex)
            End Try
        End If
    End Sub

    Public Shared Sub Show()
        Show(PanelEnvironmentInformationViews.Runtime)
    End Sub

    ''' <summary>
    ''' The current document's info is read before the panel is built and passed to its constructor
    ''' along with the initial view.
    ''' </summary>
    Public Shared Sub Show(view As PanelEnvironmentInformationViews)
        Dim currentDocumentInfo = CronoApplication.Current.GetDocumentInfo()
        VentanaBase.MostrarVentana(
            New PanelEnvironmentInformation(currentDocumentInfo, view)
        )
    End Sub

    Public Shared ShowRuntimeCommand As New Comando(
        Sub() Show(PanelEnvironmentInformationViews.Runtime)
    )
    Public Shared ShowUserCommand As New Comando(
        Sub() Show(PanelEnvironmentInformationViews.User)
    )
    Public Shared ShowDocumentCommand As New Comando(
        Sub() Show(PanelEnvironmentInformationViews.Document)
    )
    Public Shared ShowServerCommand As New Comando(
        Sub() Show(PanelEnvironmentInformationViews.Server)
    )

    ''' <summary>
    ''' Load runs LoadInfo at most once. IsLoadExecuted is set before LoadInfo, so a second call
    ''' made while loading returns at once. If LoadInfo throws, IsLoaded stays False and the load is
    ''' never retried.
    ''' </summary>
    Public MustInherit Class BaseInfoRetriever

        Inherits NotifyPropertyChanged

        Public Property IsLoaded As Boolean

        Private IsLoadExecuted As Boolean

        Public Sub Load()
            If Not IsLoadExecuted Then
                IsLoadExecuted = True
                LoadInfo()
                IsLoaded = True
                ' Load runs on a thread-pool task, so the notification is sent through the
                ' application dispatcher to reach bindings on the UI thread. It is skipped when
                ' there is no current Application.
                Application.Current?.Dispatcher.Invoke(Sub() RaisePropertyChanged())
            End If
        End Sub

        Protected MustOverride Sub LoadInfo()

    End Class

    ''' <summary>
    ''' Wraps a string-producing function; the function runs once, inside LoadInfo, and its result
    ''' is stored in Info.
    ''' </summary>
    Public Class InfoRetriever

        Inherits BaseInfoRetriever

        Public Property Info As String

        Private InfoGetter As Func(Of String)

        Sub New(getter As Func(Of String))
            Me.InfoGetter = getter
        End Sub

        Protected Overrides Sub LoadInfo()
            Info = InfoGetter()
        End Sub

    End Class

    Public Class InstallationInfoRetriever
        Inherits BaseInfoRetriever

        Public ReadOnly Property DirectoryContent As DirectoryContent
        Public ReadOnly Property InstallationFiles As IEnumerable(Of FileHashViewModel)

        Public ReadOnly Property Description As String
            Get
                Return DirectoryContent?.Description
            End Get
        End Property

        ''' <summary>
        ''' False before loading and when the list is empty. Otherwise True only if every file is
        ''' Valid; for example, three files with one BadHash give False.
        ''' </summary>
        Public ReadOnly Property IsValid As Boolean
            Get
                If IsLoaded AndAlso InstallationFiles.Count > 0 Then
                    Return InstallationFiles.ToList.TrueForAll(Function(f) f.IsValid)
                End If
                Return False
            End Get
        End Property

        Private _CronoExcelRegistryKeyExists As Boolean?

        ''' <summary>
        ''' After loading, the first read returns the snapshot taken in LoadInfo and clears it.
        ''' Later reads query the registry live, so values written afterwards are seen.
        ''' </summary>
        Public ReadOnly Property CronoExcelRegistryKeyExists As Boolean
            Get
                If Not IsLoaded Then
                    Return False
                ElseIf _CronoExcelRegistryKeyExists.HasValue Then
                    Dim read = _CronoExcelRegistryKeyExists
                    _CronoExcelRegistryKeyExists = Nothing
                    Return read.Value
                Else
                    Return RegisterKey(Of ExcelAddInRegistryKey).Exists
                End If
            End Get
        End Property

        Private _CronoExcelWellDefined As Object

        ''' <summary>
        ''' Uses the same read-once snapshot as CronoExcelRegistryKeyExists, stored boxed. The
        ''' setter raises a change notification after writing, so the next get reads the registry
        ''' directly.
        ''' </summary>
        Public Property CronoExcelWellDefined As Boolean
            Get
                If Not IsLoaded Then
                    Return False
                ElseIf _CronoExcelWellDefined IsNot Nothing Then
                    Dim objetoLeido = _CronoExcelWellDefined
                    _CronoExcelWellDefined = Nothing
                    Return CBool(objetoLeido)
                Else
                    Return ExcelAddinRegistryIsWellDefined()
                End If
            End Get
            Set(value As Boolean)
                Dim fileLoad As Integer = If(value, 3, 2)
                Try
                    ExcelAddInRegistryKey.LoadBehavior = fileLoad
                Catch ex As Exception
                    Box(Literals.CouldNotChangeRegistryValue, ex)
                End Try
                RaisePropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Branches in order. A file that deserializes and is signed is used as is. Outside
        ''' production, the output directory is listed as developer mode. A missing file, or a
        ''' signed one that failed to deserialize, means an incorrect installation. An existing
        ''' unsigned file means an incorrect format.
        ''' </summary>
        Private Sub LoadDirectoryContent()
            Dim expectedFile = EntryAssembly.Directory?.Combine($"{EntryAssembly.Name}.files")
            Dim content = expectedFile.TryCronoDeserialize(Of DirectoryContent)()
            If content IsNot Nothing AndAlso expectedFile.IsSqlSigned Then
                _DirectoryContent = content
            ElseIf Not EntryAssembly.IsProduction Then
                'Modo desarrollo: el directorio de salida de la ejecución
                _DirectoryContent = New DirectoryContent(expectedFile.Directory) With {.Description = Literals.DeveloperMode}
            ElseIf Not expectedFile.Exists OrElse expectedFile.IsSqlSigned Then
                'No existe o está firmado, entonces es una instalación vacía o antigua
                _DirectoryContent = New DirectoryContent With {.Description = Literals.IncorrectInstallation}
            Else
                _DirectoryContent = New DirectoryContent With {.Description = Literals.IncorrectFileFormat}
            End If
        End Sub

        Protected Overrides Sub LoadInfo()
            LoadDirectoryContent()
            ' Each FileHashViewModel checks its file on disk in its constructor, so all hashing
            ' happens during the background load. ToList keeps IsValid from repeating those
            ' checks.
            _InstallationFiles = DirectoryContent.Files.Select(Function(f) New FileHashViewModel(f)).ToList
            ' Registry snapshots are taken on the background thread; the getters hand them out
            ' once.
            _CronoExcelWellDefined = ExcelAddinRegistryIsWellDefined()
            _CronoExcelRegistryKeyExists = RegisterKey(Of ExcelAddInRegistryKey).Exists
        End Sub

    End Class

    Public Class FileHashViewModel
        Inherits ViewModel(Of FileHash)

        <ModelProperty>
        Public Property Name As String
        <ModelProperty>
        Public Property Version As String
        Public Property Status As FileHashStatus

        ''' <summary>
        ''' Checks run in order, and the first failure sets the status. A missing file gives
        ''' NotExists without reading its version. A file with the right version but a different MD5
        ''' gives BadHash.
        ''' </summary>
        Sub New(fileHash As FileHash)
            MyBase.New(fileHash, False)
            Name = fileHash.Name
            Version = fileHash.Version
            Dim fileInfo = EntryAssembly.Directory.Combine(Name)
            If Not fileInfo.Exists Then
                Status = FileHashStatus.NotExists
            ElseIf Not Model.Version.EsIgualA(fileInfo.FileVersion) Then
                Status = FileHashStatus.BadVersion
            ElseIf Model.Hash <> fileInfo.Md5Hash Then
                Status = FileHashStatus.BadHash
            Else
                Status = FileHashStatus.Valid
            End If
        End Sub

        Public ReadOnly Property IsValid As Boolean
            Get
                Return Status = FileHashStatus.Valid
            End Get
        End Property

        Public ReadOnly Property StatusDescription As String
            Get
                Return Status.DescriptionAttribute
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Each description is looked up by key in Literals, and StatusDescription returns that text.
    ''' </summary>
    Public Enum FileHashStatus

        <DescriptionAttribute(GetType(Language.Literals), "Correct")>
        Valid = 0
        <DescriptionAttribute(GetType(Language.Literals), "TheFileDoesNotExists")>
        NotExists = 1
        <DescriptionAttribute(GetType(Language.Literals), "TheFileDoesNotHaveTheExpectedVersion")>
        BadVersion = 2
        <DescriptionAttribute(GetType(Language.Literals), "TheFileIsNotAsExpected")>
        BadHash = 3

    End Enum

End Class

End Namespace
