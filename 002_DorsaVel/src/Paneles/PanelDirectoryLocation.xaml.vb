' Lets the user choose a directory location on Amazon S3, GitHub or the local file system, and
' check that it exists. The nested view model holds one editable location per kind at the same
' time. DriveType picks which one SelectedLocation, Name and the credentials properties read, so
' switching kinds keeps what was typed for the others. Show opens the panel modally and returns
' the selection only when the window is accepted.
Imports System.Windows
Imports ValmeZo
Imports DralaZa
Imports Sydadex.Sql

Namespace Paneles
Public Class PanelDirectoryLocation : Inherits PanelBase

    Private Sub New(location As IDirectoryLocation)
        MyBase.New(Common.Language.Literals.Location)
        ' The view model is set before InitializeComponent, so it is already the DataContext when
        ' the XAML loads.
        DataContext = New PanelPanelDirectoryLocationDrivesViewModel(location)
        InitializeComponent()

        ' The window starts 450 wide at its minimum height, and its height cannot be resized.
        StartSize = New Size(450, MinHeight)
        IsHeightSizable = False
        AcceptIconVisible = False
    End Sub

    ''' <summary>
    ''' On accept, the result may be Nothing when Local is chosen without a directory; otherwise the
    ''' caller's defaultValue is returned.
    ''' </summary>
    Public Shared Function Show(defaultValue As IDirectoryLocation) As IDirectoryLocation
        Dim panel As New PanelDirectoryLocation(defaultValue)
        If VentanaBase.MostrarVentana(panel) Then
            Return panel.DirectoryLocationViewModel.SelectedLocation
        Else
            Return defaultValue
        End If
    End Function

    Public ReadOnly Property DirectoryLocationViewModel As PanelPanelDirectoryLocationDrivesViewModel
        Get
            ' DataContext holds the view model set in the constructor and is returned as that type
            ' without an explicit cast.
            Return DataContext
        End Get
    End Property

    Public Class PanelPanelDirectoryLocationDrivesViewModel : Inherits Common.Model.NotifyPropertyChanged

        Public Property DriveType As PanelDirectoryLocationDrives
            Get
                Return _DriveType
            End Get
            Set(value As PanelDirectoryLocationDrives)
                _DriveType = value
                RaisePropertyChanged(NameOf(DriveType))
                ' SelectedLocation and Name depend on DriveType, so both are re-announced when it
                ' changes.
                RaisePropertyChanged(NameOf(SelectedLocation))
                RaisePropertyChanged(NameOf(Name))
            End Set
        End Property

        Public ReadOnly Property SelectedLocation As IDirectoryLocation
            Get
                If DriveType = PanelDirectoryLocationDrives.AmazonS3 Then
                    Return AmazonS3Location
                ElseIf DriveType = PanelDirectoryLocationDrives.GitHub Then
                    Return GitHubLocation
                ElseIf DriveType = PanelDirectoryLocationDrives.Local Then
                    ' A local location counts as selected only once it has a directory; until then
                    ' SelectedLocation is Nothing.
                    Return If(LocalLocation.Directory Is Nothing, Nothing, LocalLocation)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property Credentials As IDriveCredentials
            Get
                Return SelectedLocation?.Drive?.Credentials
            End Get
        End Property

        Public Property UseDefaultCredentials As Boolean
            Get
                Return SelectedLocation?.Drive IsNot Nothing AndAlso SelectedLocation.Drive.UseDefaultCredentials
            End Get
            Set(value As Boolean)
                If SelectedLocation?.Drive IsNot Nothing Then SelectedLocation.Drive.UseDefaultCredentials = value
                RaisePropertyChanged(NameOf(UseDefaultCredentials))
            End Set
        End Property

        Public ReadOnly Property Name As String
            Get
                Return SelectedLocation?.Name
            End Get
        End Property

        Public ReadOnly Property AmazonS3Location As New AmazonS3DirectoryLocation With {.Bucket = New AmazonS3Bucket}

        Public ReadOnly Property GitHubLocation As New GitHubDirectoryLocation With {.GitHub = New GitHubDrive}

        Public ReadOnly Property LocalLocation As New DirectoryLocation

        Public Property VerificarCommand As Comando = New Comando(AddressOf Verificar)

        Public Sub New(location As IDirectoryLocation)
            ' Local is the fallback: a Nothing location, or one of an unmatched type, leaves Local
            ' selected with a new local location.
            DriveType = PanelDirectoryLocationDrives.Local

            ' Drive kinds are tested before the DirectoryLocation type, and the null-conditional
            ' makes a Nothing location fail every test. For example, an S3 location replaces the
            ' default S3 instance with its SydadexClone result and selects AmazonS3.
            If TypeOf location?.Drive Is AmazonS3Bucket Then
                _AmazonS3Location = location.SydadexClone
                DriveType = PanelDirectoryLocationDrives.AmazonS3

            ElseIf TypeOf location?.Drive Is GitHubDrive Then
                _GitHubLocation = location.SydadexClone
                DriveType = PanelDirectoryLocationDrives.GitHub

            ElseIf TypeOf location Is DirectoryLocation Then
                _LocalLocation = location.SydadexClone
                DriveType = PanelDirectoryLocationDrives.Local
            End If

            ' A location passed in may lack a drive or credentials, so empty ones are added and
            ' the credentials bindings find an object for S3 and GitHub.
            If AmazonS3Location.Drive Is Nothing Then AmazonS3Location.Bucket = New AmazonS3Bucket
            If GitHubLocation.GitHub Is Nothing Then GitHubLocation.GitHub = New GitHubDrive
            If AmazonS3Location.Drive.Credentials Is Nothing Then AmazonS3Location.Drive.Credentials = New AmazonKey
            If GitHubLocation.Drive.Credentials Is Nothing Then GitHubLocation.Drive.Credentials = New GitHubToken
        End Sub

        Private Sub Verificar()
            Try
                ' Any exception from the existence check, including the one for an unmatched
                ' selection, is reported as a failed connection.
                If SelectedLocationExists() Then
                    UserInteraction.Box(ValmeZo.Language.Literals.SydadexServerConnectionHasBeenEstablished & vbCrLf & vbCrLf & ValmeZo.Language.Literals.TheSpecifiedDirectoryDoesExists)
                Else
                    UserInteraction.Box(ValmeZo.Language.Literals.SydadexServerConnectionHasBeenEstablished & vbCrLf & vbCrLf & ValmeZo.Language.Literals.TheSpecifiedDirectoryDoesNotExists)
                End If
            Catch ex As Exception
                UserInteraction.Box(ValmeZo.Language.Literals.TheConnectionToTheServerHasFailed, ex)
            End Try
        End Sub

        Private Function SelectedLocationExists() As Boolean
            ' The check is chosen by comparing identity against the three instances. When
            ' SelectedLocation is Nothing, as for Local without a directory, none match and the
            ' throw is caught in Verificar.
            If SelectedLocation Is AmazonS3Location Then
                Return AmazonS3Location.Bucket.FileExistsWithException(AmazonS3Location.Key)
            ElseIf SelectedLocation Is GitHubLocation Then
                Return GitHubLocation.GitHub.Exists(SelectedLocation)
            ElseIf SelectedLocation Is LocalLocation Then
                Return LocalLocation.Exists()
            Else
                Throw New NotImplementedException
            End If
        End Function

        Private _DriveType As PanelDirectoryLocationDrives
    End Class

End Class
End Namespace
