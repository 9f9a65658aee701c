' Builds an emergency-start dialog that lists application versions installed in "app-*" folders
' under the Squirrel root, so the user can launch one other than the running version or toggle
' auto-update. The constructor loads the versions before setting DataContext. Only folders whose
' UPDATES file deserializes are kept, newest version first. The start command launches the chosen
' executable only when IsAllowedVersion holds, then closes the panel. Show opens a new instance as
' a centered modal window.
Imports ValmeZo
Imports ValmeZo.Language
Imports Crono.Sql

Namespace Paneles
    Partial Public Class PanelEmergencyStart
        Inherits PanelBase

        Public Property SelectedView As PanelEmergencyStartViews

        Public Property InstalledVersions As IEnumerable(Of InstalledVersionViewModel)

        Public Property AutoUpdate As Boolean
            Get
                Return Common.Config.Common.AutoUpdate
            End Get
            Set(value As Boolean)
                ' The setter saves the shared config at once, so each toggle persists on its own.
                Common.Config.Common.AutoUpdate = value
                Common.Config.Common.Save()
            End Set
        End Property

        Private Sub New()
            MyBase.New(Literals.EmergencyStart)
            InitializeComponent()
            LoadInstalledVersions()
            ' InstalledVersions is filled before this assignment, so the new data context sees the
            ' finished list.
            DataContext = New Clon(Me)
            Me.AcceptIconVisible = False
            Me.MostrarBtnCancelar = False
        End Sub

        Private Sub LoadInstalledVersions()
            Dim versions As New List(Of InstalledVersionViewModel)
            ' If SquirrelRoot is Nothing, the empty array makes the loop run zero times and the
            ' list stays empty.
            For Each installDir As IO.DirectoryInfo In If(CronoDirectories.SquirrelRoot?.GetDirectories("app-*"), Array.Empty(Of IO.DirectoryInfo)())
                Dim installedVersion As New InstalledVersionViewModel(installDir)
                If installedVersion.UpdateInfo IsNot Nothing Then
                    versions.Add(installedVersion)
                End If
            Next
            Me.InstalledVersions = versions.OrderByDescending(Function(installed) installed.UpdateInfo?.Version)
        End Sub

        Public ReadOnly Property StartInstalledVersionCommand As New Comando(AddressOf StartInstalledVersion)

        Private Sub StartInstalledVersion(updateInfo As InstalledVersionViewModel)
            ' A null argument or a disallowed version does nothing, and the panel stays open.
            If updateInfo IsNot Nothing AndAlso updateInfo.IsAllowedVersion Then
                updateInfo.ExeFile.Start()
                Me.Close()
            End If
        End Sub

        Public Shared Shadows Sub Show()
            With VentanaBase.Create(New PanelEmergencyStart)
                .WindowStartupLocation = WindowStartupLocation.CenterScreen
                .ShowDialog()
            End With
        End Sub

        Public Class InstalledVersionViewModel

            Private ReadOnly InstallDirectory As IO.DirectoryInfo
            Public ReadOnly Property Name As String
                Get
                    Return UpdateInfo?.Name
                End Get
            End Property

            Public ReadOnly Property PublicationDate As String
                Get
                    Return UpdateInfo?.PublicationDate.ToLocalDateString()
                End Get
            End Property

            Public ReadOnly Property IsAllowedVersion As Boolean
                Get
                    ' The running version is excluded by the last check, as is any folder whose
                    ' executable is missing at the moment of the check.
                    Return UpdateInfo IsNot Nothing AndAlso ExeFile IsNot Nothing AndAlso ExeFile.ExistsNow() AndAlso Not EntryAssembly.CurrentVersion.IsEqualVersion(UpdateInfo.Version)
                End Get
            End Property

            Public ReadOnly Property UpdateInfoFile As IO.FileInfo
            Public ReadOnly Property ExeFile As IO.FileInfo
            Public ReadOnly Property UpdateInfo As UpdateInfo

            Sub New(installDir As IO.DirectoryInfo)
                Me.InstallDirectory = installDir
                _UpdateInfoFile = InstallDirectory.Combine("UPDATES")
                ' When this is Nothing, ExeFile is never set and LoadInstalledVersions leaves the
                ' folder out.
                _UpdateInfo = UpdateInfoFile.TryCronoDeserialize(Of UpdateInfo)()
                If UpdateInfo IsNot Nothing Then
                    ' The executable is named after the parent folder of the install directory.
                    _ExeFile = InstallDirectory.Combine(InstallDirectory.Parent.Name, FileExtensions.EXE)
                End If
            End Sub


        End Class
    End Class
End Namespace
