' A WPF panel that lets the user pick a file or folder on a registered server. The shared
' SelectLocation builds the panel and, while no server can take file publication, offers to add
' one. It then shows the window and turns the accepted selection into a file or directory
' location. The constructor subscribes to configuration changes so the server list is rebuilt, and
' SelectLocation's Finally block unsubscribes. GuardarCambios checks the selection before the
' window may close.
Imports ValmeZo
Imports Crono.Sql
Imports System.Windows

Namespace Paneles
  Public Class PanelSelectServerLocation
    Inherits PanelBase

    Public Property SelectedPath As String
    Public Property SelectedServer As RegisteredServer
    Public Property SelectedAccessiblePath As AccessiblePath
      Set (ByVal value As AccessiblePath)
        _SelectedAccessiblePath = value

        If value IsNot Nothing AndAlso value.IsFile AndAlso AllowChangeName Then
          FileName = value.Path
        End If
      End Set
      Get
        Return _SelectedAccessiblePath
      End Get
    End Property
    Public Property AvailableServers As IEnumerable(Of RegisteredServer)
    Public Property AllowChangeName As Boolean
    Public Property FileName As String
    ''' <summary>
    ''' A file selection yields its parent folder's full path, a folder yields its own, and no
    ''' selection yields Nothing.
    ''' </summary>
    Public ReadOnly Property FilePath As String
      Get
        If SelectedAccessiblePath IsNot Nothing AndAlso SelectedAccessiblePath.IsFile Then
          Return SelectedAccessiblePath.Parent.FullPath
        Else
          Return SelectedAccessiblePath?.FullPath
        End If
      End Get
    End Property
    Public ReadOnly Property ShowNameField As Boolean
      Get
        Return Type = PanelSelectServerLocationType.File
      End Get
    End Property
    Public ReadOnly Property FileExtensions As IEnumerable(Of FileExtensions)
      Get
        Return {Me.FileExtension}
      End Get
    End Property
    Public ReadOnly Property FileExtension As FileExtensions

    Private Enum PanelSelectServerLocationType
      File
      Directory
    End Enum

    Private ReadOnly Mode As PanelSelectServerLocationMode
    Private ReadOnly Type As PanelSelectServerLocationType
    Private _SelectedAccessiblePath As AccessiblePath

    ''' <summary>
    ''' InitializeComponent and UpdateServers run before SelectedServer is assigned, so the assigned
    ''' server can be looked up in AvailableServers. DataContext is set only after all properties
    ''' hold their starting values.
    ''' </summary>
    Private Sub New(ByVal server As RegisteredServer, ByVal location As ILocation, ByVal fileName As String, ByVal fileExtension As FileExtensions, ByVal allowChangeName As Boolean, ByVal mode As PanelSelectServerLocationMode, ByVal type As PanelSelectServerLocationType)
      MyBase.New(ValmeZo.Language.Literals.SelectLocation)

      Me.FileName = fileName
      Me._FileExtension = fileExtension
      Me.AllowChangeName = allowChangeName
      Me.Mode = mode
      Me.Type = type

      Me.InitializeComponent()
      Me.UpdateServers()

      Me.SelectedServer = server
      If SelectedServer IsNot Nothing AndAlso location IsNot Nothing Then
        ' The incoming location is turned into a path relative to the chosen server's drive;
        ' without a server it is ignored.
        Me.SelectedPath = SelectedServer.DirectoryLocation.Drive.FilePathFromLocation(location)
      End If
      If SelectedServer Is Nothing Then
        Me.SelectedServer = Me.AvailableServers.FirstOrDefault
      End If

      Me.DataContext = New Clon(Me)
      Me.StartSize = New Size(500, 550)
      Me.AcceptIconVisible = False

      AddHandler CommonConfiguration.ConfigurationChanged, AddressOf OnCommonConfigurationChanged
    End Sub

    ''' <summary>
    ''' The two parts are joined with "/": FilePath "docs" and FileName "a.txt" give "docs/a.txt",
    ''' and an empty FilePath gives just "a.txt".
    ''' </summary>
    Public Function FullSelectedPath() As String
      If FilePath.IsNullOrEmpty Then
        Return FileName
      Else
        Return $"{FilePath}/{FileName}"
      End If
    End Function

    ''' <summary>
    ''' SelectedServer must be set; FilePath is combined onto that server's root directory location.
    ''' </summary>
    Public Function DirectoryLocation() As IDirectoryLocation
      Return SelectedServer.DirectoryLocation.CombineDirectory(FilePath)
    End Function

    Public Function FileLocation() As IFileLocation
      Return DirectoryLocation.Combine(FileName)
    End Function

    Public Function IsSaveFileDialog()
      Return Mode = PanelSelectServerLocationMode.Save AndAlso Type = PanelSelectServerLocationType.File
    End Function

    ''' <summary>
    ''' The collection view is rebuilt, so the old selection is found again by Name. A server that
    ''' no longer allows file publication leaves SelectedServer as Nothing.
    ''' </summary>
    Private Sub UpdateServers()
      Dim selectedServerName = SelectedServer
      Me.AvailableServers = New GenericCollectionView(Of RegisteredServer)(Config.Common.Servers) With {.Filter = Function(sr) sr.AllowFilePublication}
      If selectedServerName IsNot Nothing Then
        Me.SelectedServer = Me.AvailableServers.FirstOrDefault(Function(s) s.Name = selectedServerName?.Name)
      End If
    End Sub

    Private Sub OnCommonConfigurationChanged()
      UpdateServers()
      Me.NotifySomePropertiesMightHaveChanged
    End Sub

    ''' <summary>
    ''' Checks run in order: a selection exists, it is allowed, and in file mode a name is given. A
    ''' name that matches none of the extension's patterns gets the default extension, so "report"
    ''' becomes "report" plus that extension. In save-file mode, replacing an existing file needs
    ''' the user's confirmation.
    ''' </summary>
    Public Overrides Function GuardarCambios() As Boolean
      If Me.SelectedAccessiblePath Is Nothing Then
        UserInteraction.Box(ValmeZo.Language.Literals.YouMustSelectAFolder)
        Return False
      ElseIf Not Me.SelectedAccessiblePath.IsAllowed Then
        UserInteraction.Box(String.Format(ValmeZo.Language.Literals.CannotSaveIntoFolderParameterBetweenQuotes, Me.FilePath))
        Return False
      ElseIf Type = PanelSelectServerLocationType.File Then
        If Me.FileName.IsNullOrEmpty Then
          UserInteraction.Box(ValmeZo.Language.Literals.YouMustSpecifyFileName)
          Return False
        End If

        If Not Me.FileName.MatchWildCards(Me.FileExtension.Patterns) Then
          Me.FileName &= Me.FileExtension.DefaultExtension
        End If
      End If

      If Me.IsSaveFileDialog AndAlso FileLocation.Exists AndAlso Not UserInteraction.WarningQuestion(String.Format(ValmeZo.Language.Literals.ParameterAlreadyExistsAskWantReplaceIt, FullSelectedPath)) Then
        Return False
      End If

      Return True
    End Function

    ''' <summary>
    ''' Returns Nothing when no usable server exists, the new file or directory location when the
    ''' window is accepted, and the original location when it is cancelled.
    ''' </summary>
    Private Shared Function SelectLocation(location As ILocation, fileName As String, fileExtension As FileExtensions, allowChangeName As Boolean, mode As PanelSelectServerLocationMode, type As PanelSelectServerLocationType) As ILocation
      Dim panelCarga = New PanelSelectServerLocation(location?.FindRegisteredServer, location, fileName, fileExtension, allowChangeName, mode, type)
      Try
      ' Count is read again on each pass, so servers added inside the loop end it only once
      ' AvailableServers has been rebuilt.
      While panelCarga.AvailableServers.Count = 0 AndAlso UserInteraction.Question(ValmeZo.Language.Literals.YouHaveNoRegisteredServerThatSupportsPublishingAskWantToAddOneNow)
        ' When every configured server is a demo, a new server is created straight away. Otherwise
        ' servers exist but none allow publication, so the global options open on the
        ' registered-servers view.
        If Config.Common.Servers.Where(Function(rs) Not rs.IsDemo).Count = 0 Then
          Dim servers As New List(Of RegisteredServer)(Config.Common.Servers)
          If PanelRegisteredServer.CreateNewRegisteredServer(servers) Then
            Config.Common.Servers = servers
          End If
        Else
          PanelGlobalOptions.Show(PanelGlobalOptionsViews.RegisteredServers)
        End If
      End While
      If panelCarga.AvailableServers.Count = 0 Then
        Return Nothing
      ElseIf VentanaBase.MostrarVentana(panelCarga) Then
        If type = PanelSelectServerLocationType.File Then
          Return panelCarga.FileLocation
        Else
          Return panelCarga.DirectoryLocation
        End If
      Else
        Return location
      End If
      Finally
        ' Detaches the handler the constructor attached, on every exit path including exceptions.
        RemoveHandler CommonConfiguration.ConfigurationChanged, AddressOf panelCarga.OnCommonConfigurationChanged
      End Try
    End Function

    Public Overloads Shared Function OpenDialog(location As IFileLocation, fileName As String, fileExtension As FileExtensions, allowChangeName As Boolean) As IFileLocation
      Return SelectLocation(location, fileName, fileExtension, allowChangeName, PanelSelectServerLocationMode.Open, PanelSelectServerLocationType.File)
    End Function

    Public Overloads Shared Function SaveDialog(location As IFileLocation, fileName As String, fileExtension As FileExtensions, allowChangeName As Boolean) As IFileLocation
      Return SelectLocation(location, fileName, fileExtension, allowChangeName, PanelSelectServerLocationMode.Save, PanelSelectServerLocationType.File)
    End Function

    ''' <summary>
    ''' Directory mode never allows renaming and passes no file name.
    ''' </summary>
    Public Shared Function SelectDirectory(currentSelected As IDirectoryLocation, fileExtension As FileExtensions) As IDirectoryLocation
      Return SelectLocation(currentSelected, Nothing, fileExtension, False, PanelSelectServerLocationMode.Open, PanelSelectServerLocationType.Directory)
    End Function
  End Class

End Namespace
